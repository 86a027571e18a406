Namespace My.Resources

    ''' <summary>
    ''' The strings and icons of My Project\Resources.resx.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("EllaRen.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property accelpump_graph1() As String
            Get
                Return ResourceManager.GetString("accelpump_graph1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property accelpump_graph1_x() As String
            Get
                Return ResourceManager.GetString("accelpump_graph1_x", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property accelpump_graph1_y() As String
            Get
                Return ResourceManager.GetString("accelpump_graph1_y", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property accelpump_graph2() As String
            Get
                Return ResourceManager.GetString("accelpump_graph2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property accelpump_graph2_x() As String
            Get
                Return ResourceManager.GetString("accelpump_graph2_x", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property accelpump_graph2_y() As String
            Get
                Return ResourceManager.GetString("accelpump_graph2_y", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property accelpumpform_title() As String
            Get
                Return ResourceManager.GetString("accelpumpform_title", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property accelpumpsavefile_Complete() As String
            Get
                Return ResourceManager.GetString("accelpumpsavefile_Complete", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property adjDataTitle() As String
            Get
                Return ResourceManager.GetString("adjDataTitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property adjgraphform_title() As String
            Get
                Return ResourceManager.GetString("adjgraphform_title", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property adjmapform_title() As String
            Get
                Return ResourceManager.GetString("adjmapform_title", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property comm_err() As String
            Get
                Return ResourceManager.GetString("comm_err", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property comm_err_timeout() As String
            Get
                Return ResourceManager.GetString("comm_err_timeout", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property comm_err_version() As String
            Get
                Return ResourceManager.GetString("comm_err_version", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property comm_failure() As String
            Get
                Return ResourceManager.GetString("comm_failure", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property comm_failure_char() As String
            Get
                Return ResourceManager.GetString("comm_failure_char", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property comm_failure_checksum() As String
            Get
                Return ResourceManager.GetString("comm_failure_checksum", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property comm_failure_format() As String
            Get
                Return ResourceManager.GetString("comm_failure_format", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property comm_failure_length() As String
            Get
                Return ResourceManager.GetString("comm_failure_length", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property comm_failure_num() As String
            Get
                Return ResourceManager.GetString("comm_failure_num", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property comm_failure_send() As String
            Get
                Return ResourceManager.GetString("comm_failure_send", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property comm_ignore_answer() As String
            Get
                Return ResourceManager.GetString("comm_ignore_answer", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property comm_ignore_device() As String
            Get
                Return ResourceManager.GetString("comm_ignore_device", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property comm_ignore_method() As String
            Get
                Return ResourceManager.GetString("comm_ignore_method", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property comm_ignore_model() As String
            Get
                Return ResourceManager.GetString("comm_ignore_model", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property comm_ignore_version() As String
            Get
                Return ResourceManager.GetString("comm_ignore_version", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property comm_not_create() As String
            Get
                Return ResourceManager.GetString("comm_not_create", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property comm_not_port() As String
            Get
                Return ResourceManager.GetString("comm_not_port", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property comm_password_error() As String
            Get
                Return ResourceManager.GetString("comm_password_error", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property comm_socket_used() As String
            Get
                Return ResourceManager.GetString("comm_socket_used", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property data_verify_complete() As String
            Get
                Return ResourceManager.GetString("data_verify_complete", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property data_verify_error() As String
            Get
                Return ResourceManager.GetString("data_verify_error", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property data_write_complete() As String
            Get
                Return ResourceManager.GetString("data_write_complete", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property dwelltime_graph() As String
            Get
                Return ResourceManager.GetString("dwelltime_graph", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property dwelltime_graph_x() As String
            Get
                Return ResourceManager.GetString("dwelltime_graph_x", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property dwelltime_graph_y() As String
            Get
                Return ResourceManager.GetString("dwelltime_graph_y", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property dwelltimeadjust_graph() As String
            Get
                Return ResourceManager.GetString("dwelltimeadjust_graph", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property dwelltimeadjust_graph_x() As String
            Get
                Return ResourceManager.GetString("dwelltimeadjust_graph_x", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property dwelltimeadjust_graph_y() As String
            Get
                Return ResourceManager.GetString("dwelltimeadjust_graph_y", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property dwelltimeadjustform_title() As String
            Get
                Return ResourceManager.GetString("dwelltimeadjustform_title", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property dwelltimeform_title() As String
            Get
                Return ResourceManager.GetString("dwelltimeform_title", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property fullDataTitle() As String
            Get
                Return ResourceManager.GetString("fullDataTitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property fullgraphform_title() As String
            Get
                Return ResourceManager.GetString("fullgraphform_title", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property fullmapform_title() As String
            Get
                Return ResourceManager.GetString("fullmapform_title", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property graph_adjust_title() As String
            Get
                Return ResourceManager.GetString("graph_adjust_title", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property graph_full_title() As String
            Get
                Return ResourceManager.GetString("graph_full_title", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property graph_ignition_adjust_title() As String
            Get
                Return ResourceManager.GetString("graph_ignition_adjust_title", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property graph_ignition_title() As String
            Get
                Return ResourceManager.GetString("graph_ignition_title", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property graph_title_fonttype() As String
            Get
                Return ResourceManager.GetString("graph_title_fonttype", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ignitionAdjustDataTitle() As String
            Get
                Return ResourceManager.GetString("ignitionAdjustDataTitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ignitionadjustgraphform_title() As String
            Get
                Return ResourceManager.GetString("ignitionadjustgraphform_title", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ignitionadjustmapform_title() As String
            Get
                Return ResourceManager.GetString("ignitionadjustmapform_title", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ignitionDataTitle() As String
            Get
                Return ResourceManager.GetString("ignitionDataTitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ignitiongraphform_title() As String
            Get
                Return ResourceManager.GetString("ignitiongraphform_title", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ignitionmapform_title() As String
            Get
                Return ResourceManager.GetString("ignitionmapform_title", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property information_powerdown() As String
            Get
                Return ResourceManager.GetString("information_powerdown", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property menu_advance() As String
            Get
                Return ResourceManager.GetString("menu_advance", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property menu_decrease() As String
            Get
                Return ResourceManager.GetString("menu_decrease", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property menu_expand() As String
            Get
                Return ResourceManager.GetString("menu_expand", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property menu_increase() As String
            Get
                Return ResourceManager.GetString("menu_increase", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property menu_long() As String
            Get
                Return ResourceManager.GetString("menu_long", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property menu_magnification() As String
            Get
                Return ResourceManager.GetString("menu_magnification", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property menu_reduce() As String
            Get
                Return ResourceManager.GetString("menu_reduce", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property menu_retard() As String
            Get
                Return ResourceManager.GetString("menu_retard", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property menu_short() As String
            Get
                Return ResourceManager.GetString("menu_short", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property messagebox_error() As String
            Get
                Return ResourceManager.GetString("messagebox_error", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property messagebox_infomation() As String
            Get
                Return ResourceManager.GetString("messagebox_infomation", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property messagebox_warning() As String
            Get
                Return ResourceManager.GetString("messagebox_warning", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property newmapname() As String
            Get
                Return ResourceManager.GetString("newmapname", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property noReplacer_message() As String
            Get
                Return ResourceManager.GetString("noReplacer_message", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property nosaveopen_message() As String
            Get
                Return ResourceManager.GetString("nosaveopen_message", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property paste_invaliddata() As String
            Get
                Return ResourceManager.GetString("paste_invaliddata", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property paste_notcolum() As String
            Get
                Return ResourceManager.GetString("paste_notcolum", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property paste_notline() As String
            Get
                Return ResourceManager.GetString("paste_notline", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property paste_notselect() As String
            Get
                Return ResourceManager.GetString("paste_notselect", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property savefile_Complete() As String
            Get
                Return ResourceManager.GetString("savefile_Complete", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property savefileform_title() As String
            Get
                Return ResourceManager.GetString("savefileform_title", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property setting_value_over() As String
            Get
                Return ResourceManager.GetString("setting_value_over", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property setting_value_under() As String
            Get
                Return ResourceManager.GetString("setting_value_under", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property status_connect_connect() As String
            Get
                Return ResourceManager.GetString("status_connect_connect", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property status_connect_disconnect() As String
            Get
                Return ResourceManager.GetString("status_connect_disconnect", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property title_data_abort() As String
            Get
                Return ResourceManager.GetString("title_data_abort", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property title_data_ing() As String
            Get
                Return ResourceManager.GetString("title_data_ing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property title_data_read() As String
            Get
                Return ResourceManager.GetString("title_data_read", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property title_data_verify() As String
            Get
                Return ResourceManager.GetString("title_data_verify", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property title_data_write() As String
            Get
                Return ResourceManager.GetString("title_data_write", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property tps_out_of_band() As String
            Get
                Return ResourceManager.GetString("tps_out_of_band", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ignition_pro() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("ignition_pro", resourceCulture), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property ignition_regurer() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("ignition_regurer", resourceCulture), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property injection_full() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("injection_full", resourceCulture), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property injection_sub() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("injection_sub", resourceCulture), Global.System.Drawing.Icon)
            End Get
        End Property
    End Module
End Namespace
