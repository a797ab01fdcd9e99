Imports App.Support

Partial Class frm_Data
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.o_node_commands = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn35 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn36 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn37 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column63 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Model = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column64 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column65 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column66 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column67 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column68 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column79 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column80 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column89 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column90 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column118 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column119 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column121 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column122 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column123 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column165 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column166 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_log_list = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn38 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn39 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column34 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column93 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.msgwheel_distribution_lists = New System.Windows.Forms.ComboBox()
        Me.DataGridViewTextBoxColumn50 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn51 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn52 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn53 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn54 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column15 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column19 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column31 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column44 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column70 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column84 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column85 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column97 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column98 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_system_list = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn55 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn56 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn57 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_node_command_options = New System.Windows.Forms.ListBox()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.Label171 = New System.Windows.Forms.Label()
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.o_device_command_list = New System.Windows.Forms.DataGridView()
        Me.Column82 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_config_list = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn40 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn41 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn42 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_email_list = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn43 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn44 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn45 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn46 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn47 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn48 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn49 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_controller_list = New System.Windows.Forms.DataGridView()
        Me.o_controller_id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_controller_vendor = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_controller_ip_address = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column62 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column72 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column75 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column76 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_category_list = New System.Windows.Forms.DataGridView()
        Me.x_category_name = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.x_wallpaper_image_file_name = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_node_list = New System.Windows.Forms.DataGridView()
        Me.o_custom_name = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_default_name = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_custom_location = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_command_class = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_reference_id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_node_id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_type_string = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_value = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_current_status = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_hidden = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_is_device = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_is_node = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_relationship = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_cagegory = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_last_change = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_last_update = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_updated = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_ack = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_device_override = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_device_mfg_name = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_device_mfg_id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_device_mfg_product_type = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_device_mfg_product_id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_customer_category = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_allow_remote_control = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_device_wallpaper_image_filename = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_category_wallpaper_image_filename = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_system_category = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_ip_userid = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_ip_password = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_zwave_interview_status = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_dashboard_value_display = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column16 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column17 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column24 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column25 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column26 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column28 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column32 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column35 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.default_value = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cust_dev_parm1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cust_dev_parm2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cust_dev_parm3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cust_dev_parm4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cust_dev_parm5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column69 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column77 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column78 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column81 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column83 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column88 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column92 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column95 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column100 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column114 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column115 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column116 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column200 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column201 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_event_list = New System.Windows.Forms.DataGridView()
        Me.Column0 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column12 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column13 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column14 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column18 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column20 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column21 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column22 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column23 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column27 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column29 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column30 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column33 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column36 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column37 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column38 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column39 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column40 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column41 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column42 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column43 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column45 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column49 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column50 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column51 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column52 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column53 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column54 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column55 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column56 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column57 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column59 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column60 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column61 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column71 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column73 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column74 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column86 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column87 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column91 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column94 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column96 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column99 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column101 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column102 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column103 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column104 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column105 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column106 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column107 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column108 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column109 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column110 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column111 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column112 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column113 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column168 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column169 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_device_specification = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn7 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn8 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn9 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn10 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn11 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn12 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn13 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn14 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn15 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn16 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn17 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn18 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn19 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn20 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn21 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn22 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn23 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn24 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn25 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn26 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn27 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn28 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn29 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn30 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn31 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn32 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn33 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn34 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column48 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column120 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_template = New System.Windows.Forms.DataGridView()
        Me.Column5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column7 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column8 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column9 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column10 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column11 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column58 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column46 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column47 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column117 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_finger = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn58 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn59 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn60 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn61 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn62 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn63 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn64 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn65 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn66 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn67 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn68 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn69 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn70 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn71 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn72 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn73 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn74 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn75 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn76 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn77 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn78 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column225 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column226 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column227 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column228 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column229 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column230 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column231 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column232 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column233 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column234 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column235 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column236 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column237 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column238 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column239 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column240 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column241 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column242 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column243 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column244 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column245 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_user_config = New System.Windows.Forms.DataGridView()
        Me.Column124 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column125 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column126 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column127 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column128 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column129 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column130 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column131 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column132 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column133 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column134 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column135 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column136 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column137 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column138 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column139 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column140 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column141 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column142 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column143 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column144 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column145 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column146 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column147 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column148 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column149 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column150 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column151 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column152 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column153 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column154 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column155 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column156 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column157 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column158 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column159 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column160 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column161 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column162 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column172 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column163 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column164 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column167 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.event_save_list = New System.Windows.Forms.ListBox()
        Me.o_ftp_accounts = New System.Windows.Forms.DataGridView()
        Me.Column176 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn79 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column177 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn80 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn81 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column170 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column173 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column174 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column171 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column188 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column194 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column195 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column199 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_device_data = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn82 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column175 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_customer_details = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn83 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn84 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn86 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column202 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn87 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn88 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn89 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn90 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn91 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column178 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column179 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column203 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column180 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column181 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column182 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column204 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column205 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column206 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column207 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column208 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column209 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column210 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column211 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column212 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column213 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column214 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column215 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column216 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column217 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column218 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column219 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column220 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column221 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column222 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column223 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column224 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column183 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column187 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column246 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_device_locations = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn92 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn93 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn94 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn95 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn96 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn97 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn98 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn99 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_user_my_devices = New System.Windows.Forms.DataGridView()
        Me.Column192 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column193 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column190 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column189 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column191 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_user_device_filters = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn100 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn101 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn103 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn104 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn105 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn106 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn107 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn108 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn109 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn110 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn111 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn112 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn113 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_subscription_values = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn85 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn102 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column197 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn114 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column198 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column196 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_Web_Browser = New System.Windows.Forms.WebBrowser()
        Me.o_unusable_volumes = New System.Windows.Forms.ListBox()
        Me.o_service_instance_list = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn115 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn117 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_schedule = New System.Windows.Forms.DataGridView()
        Me.Column184 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column248 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column185 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column186 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column249 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column247 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.o_product_catalog = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn116 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn118 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn119 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn120 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn121 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn122 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn123 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn124 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn125 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn126 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn127 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn128 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn129 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn130 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.o_node_commands, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.o_log_list, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.o_system_list, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel6.SuspendLayout()
        CType(Me.o_device_command_list, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.o_config_list, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.o_email_list, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.o_controller_list, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.o_category_list, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.o_node_list, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.o_event_list, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.o_device_specification, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.o_template, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.o_finger, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.o_user_config, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.o_ftp_accounts, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.o_device_data, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.o_customer_details, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.o_device_locations, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.o_user_my_devices, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.o_user_device_filters, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.o_subscription_values, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.o_service_instance_list, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.o_schedule, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.o_product_catalog, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'o_node_commands
        '
        Me.o_node_commands.AllowUserToResizeColumns = False
        Me.o_node_commands.AllowUserToResizeRows = False
        Me.o_node_commands.CausesValidation = False
        Me.o_node_commands.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.o_node_commands.ColumnHeadersVisible = False
        Me.o_node_commands.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn35, Me.DataGridViewTextBoxColumn36, Me.DataGridViewTextBoxColumn37, Me.Column63, Me.Model, Me.Column64, Me.Column65, Me.Column66, Me.Column67, Me.Column68, Me.Column79, Me.Column80, Me.Column89, Me.Column90, Me.Column118, Me.Column119, Me.Column121, Me.Column122, Me.Column123, Me.Column165, Me.Column166})
        Me.o_node_commands.EnableHeadersVisualStyles = False
        Me.o_node_commands.Location = New System.Drawing.Point(393, 11)
        Me.o_node_commands.Margin = New System.Windows.Forms.Padding(2)
        Me.o_node_commands.MultiSelect = False
        Me.o_node_commands.Name = StringDecoder.DecodeString(11964)
        Me.o_node_commands.RowHeadersVisible = False
        Me.o_node_commands.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.o_node_commands.Size = New System.Drawing.Size(118, 132)
        Me.o_node_commands.TabIndex = 1167
        Me.o_node_commands.Visible = False
        '
        'DataGridViewTextBoxColumn35
        '
        Me.DataGridViewTextBoxColumn35.HeaderText = StringDecoder.DecodeString(11995)
        Me.DataGridViewTextBoxColumn35.Name = StringDecoder.DecodeString(12012)
        '
        'DataGridViewTextBoxColumn36
        '
        Me.DataGridViewTextBoxColumn36.HeaderText = StringDecoder.DecodeString(12067)
        Me.DataGridViewTextBoxColumn36.Name = StringDecoder.DecodeString(12092)
        '
        'DataGridViewTextBoxColumn37
        '
        Me.DataGridViewTextBoxColumn37.HeaderText = StringDecoder.DecodeString(12147)
        Me.DataGridViewTextBoxColumn37.Name = StringDecoder.DecodeString(12156)
        '
        'Column63
        '
        Me.Column63.HeaderText = StringDecoder.DecodeString(12211)
        Me.Column63.Name = StringDecoder.DecodeString(12222)
        '
        'Model
        '
        Me.Model.HeaderText = StringDecoder.DecodeString(12239)
        Me.Model.Name = StringDecoder.DecodeString(12211)
        '
        'Column64
        '
        Me.Column64.HeaderText = StringDecoder.DecodeString(12266)
        Me.Column64.Name = StringDecoder.DecodeString(12295)
        '
        'Column65
        '
        Me.Column65.HeaderText = StringDecoder.DecodeString(12312)
        Me.Column65.Name = StringDecoder.DecodeString(12341)
        '
        'Column66
        '
        Me.Column66.HeaderText = StringDecoder.DecodeString(12358)
        Me.Column66.Name = StringDecoder.DecodeString(12375)
        '
        'Column67
        '
        Me.Column67.HeaderText = StringDecoder.DecodeString(8831)
        Me.Column67.Name = StringDecoder.DecodeString(12392)
        '
        'Column68
        '
        Me.Column68.HeaderText = StringDecoder.DecodeString(12409)
        Me.Column68.Name = StringDecoder.DecodeString(12424)
        '
        'Column79
        '
        Me.Column79.HeaderText = StringDecoder.DecodeString(12441)
        Me.Column79.Name = StringDecoder.DecodeString(12472)
        '
        'Column80
        '
        Me.Column80.HeaderText = StringDecoder.DecodeString(12489)
        Me.Column80.Name = StringDecoder.DecodeString(12518)
        '
        'Column89
        '
        Me.Column89.HeaderText = StringDecoder.DecodeString(12535)
        Me.Column89.Name = StringDecoder.DecodeString(12560)
        '
        'Column90
        '
        Me.Column90.HeaderText = StringDecoder.DecodeString(12577)
        Me.Column90.Name = StringDecoder.DecodeString(12600)
        '
        'Column118
        '
        Me.Column118.HeaderText = StringDecoder.DecodeString(12617)
        Me.Column118.Name = StringDecoder.DecodeString(12630)
        '
        'Column119
        '
        Me.Column119.HeaderText = StringDecoder.DecodeString(12409)
        Me.Column119.Name = StringDecoder.DecodeString(12649)
        '
        'Column121
        '
        Me.Column121.HeaderText = StringDecoder.DecodeString(12668)
        Me.Column121.Name = StringDecoder.DecodeString(12705)
        '
        'Column122
        '
        Me.Column122.HeaderText = StringDecoder.DecodeString(12724)
        Me.Column122.Name = StringDecoder.DecodeString(12757)
        '
        'Column123
        '
        Me.Column123.HeaderText = StringDecoder.DecodeString(12776)
        Me.Column123.Name = StringDecoder.DecodeString(12801)
        '
        'Column165
        '
        Me.Column165.HeaderText = StringDecoder.DecodeString(12820)
        Me.Column165.Name = StringDecoder.DecodeString(12845)
        '
        'Column166
        '
        Me.Column166.HeaderText = StringDecoder.DecodeString(12864)
        Me.Column166.Name = StringDecoder.DecodeString(12883)
        '
        'o_log_list
        '
        Me.o_log_list.AllowUserToResizeColumns = False
        Me.o_log_list.AllowUserToResizeRows = False
        Me.o_log_list.CausesValidation = False
        Me.o_log_list.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.o_log_list.ColumnHeadersVisible = False
        Me.o_log_list.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn38, Me.DataGridViewTextBoxColumn39, Me.Column34, Me.Column93})
        Me.o_log_list.EnableHeadersVisualStyles = False
        Me.o_log_list.Location = New System.Drawing.Point(251, 267)
        Me.o_log_list.Margin = New System.Windows.Forms.Padding(2)
        Me.o_log_list.MultiSelect = False
        Me.o_log_list.Name = StringDecoder.DecodeString(12902)
        Me.o_log_list.RowHeadersVisible = False
        Me.o_log_list.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.o_log_list.Size = New System.Drawing.Size(140, 119)
        Me.o_log_list.TabIndex = 1166
        Me.o_log_list.Visible = False
        '
        'DataGridViewTextBoxColumn38
        '
        Me.DataGridViewTextBoxColumn38.HeaderText = StringDecoder.DecodeString(12923)
        Me.DataGridViewTextBoxColumn38.Name = StringDecoder.DecodeString(12940)
        '
        'DataGridViewTextBoxColumn39
        '
        Me.DataGridViewTextBoxColumn39.HeaderText = StringDecoder.DecodeString(12995)
        Me.DataGridViewTextBoxColumn39.Name = StringDecoder.DecodeString(13016)
        '
        'Column34
        '
        Me.Column34.HeaderText = StringDecoder.DecodeString(13071)
        Me.Column34.Name = StringDecoder.DecodeString(13096)
        '
        'Column93
        '
        Me.Column93.HeaderText = StringDecoder.DecodeString(13113)
        Me.Column93.Name = StringDecoder.DecodeString(13122)
        '
        'msgwheel_distribution_lists
        '
        Me.msgwheel_distribution_lists.Font = New System.Drawing.Font(StringDecoder.DecodeString(13139), 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.msgwheel_distribution_lists.FormattingEnabled = True
        Me.msgwheel_distribution_lists.Location = New System.Drawing.Point(5, 20)
        Me.msgwheel_distribution_lists.Name = StringDecoder.DecodeString(13180)
        Me.msgwheel_distribution_lists.Size = New System.Drawing.Size(196, 28)
        Me.msgwheel_distribution_lists.Sorted = True
        Me.msgwheel_distribution_lists.TabIndex = 1153
        '
        'DataGridViewTextBoxColumn50
        '
        Me.DataGridViewTextBoxColumn50.HeaderText = StringDecoder.DecodeString(13235)
        Me.DataGridViewTextBoxColumn50.Name = StringDecoder.DecodeString(13262)
        '
        'DataGridViewTextBoxColumn51
        '
        Me.DataGridViewTextBoxColumn51.HeaderText = StringDecoder.DecodeString(13317)
        Me.DataGridViewTextBoxColumn51.Name = StringDecoder.DecodeString(13336)
        Me.DataGridViewTextBoxColumn51.Width = 30
        '
        'DataGridViewTextBoxColumn52
        '
        Me.DataGridViewTextBoxColumn52.HeaderText = StringDecoder.DecodeString(13391)
        Me.DataGridViewTextBoxColumn52.Name = StringDecoder.DecodeString(13414)
        '
        'DataGridViewTextBoxColumn53
        '
        Me.DataGridViewTextBoxColumn53.HeaderText = StringDecoder.DecodeString(12239)
        Me.DataGridViewTextBoxColumn53.Name = StringDecoder.DecodeString(13469)
        '
        'DataGridViewTextBoxColumn54
        '
        Me.DataGridViewTextBoxColumn54.HeaderText = StringDecoder.DecodeString(13524)
        Me.DataGridViewTextBoxColumn54.Name = StringDecoder.DecodeString(13535)
        '
        'Column15
        '
        Me.Column15.HeaderText = StringDecoder.DecodeString(13590)
        Me.Column15.Name = StringDecoder.DecodeString(13615)
        '
        'Column19
        '
        Me.Column19.HeaderText = StringDecoder.DecodeString(13632)
        Me.Column19.Name = StringDecoder.DecodeString(13659)
        '
        'Column31
        '
        Me.Column31.HeaderText = StringDecoder.DecodeString(13676)
        Me.Column31.Name = StringDecoder.DecodeString(13693)
        '
        'Column44
        '
        Me.Column44.HeaderText = StringDecoder.DecodeString(13710)
        Me.Column44.Name = StringDecoder.DecodeString(13731)
        '
        'Column70
        '
        Me.Column70.HeaderText = StringDecoder.DecodeString(13748)
        Me.Column70.Name = StringDecoder.DecodeString(13773)
        '
        'Column84
        '
        Me.Column84.HeaderText = StringDecoder.DecodeString(13790)
        Me.Column84.Name = StringDecoder.DecodeString(13807)
        '
        'Column85
        '
        Me.Column85.HeaderText = StringDecoder.DecodeString(13824)
        Me.Column85.Name = StringDecoder.DecodeString(13847)
        '
        'Column97
        '
        Me.Column97.HeaderText = StringDecoder.DecodeString(13864)
        Me.Column97.Name = StringDecoder.DecodeString(13879)
        '
        'Column98
        '
        Me.Column98.HeaderText = StringDecoder.DecodeString(13896)
        Me.Column98.Name = StringDecoder.DecodeString(13913)
        '
        'o_system_list
        '
        Me.o_system_list.AllowUserToResizeColumns = False
        Me.o_system_list.AllowUserToResizeRows = False
        Me.o_system_list.CausesValidation = False
        Me.o_system_list.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.o_system_list.ColumnHeadersVisible = False
        Me.o_system_list.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn55, Me.DataGridViewTextBoxColumn56, Me.DataGridViewTextBoxColumn57})
        Me.o_system_list.EnableHeadersVisualStyles = False
        Me.o_system_list.Location = New System.Drawing.Point(126, 267)
        Me.o_system_list.Margin = New System.Windows.Forms.Padding(2)
        Me.o_system_list.MultiSelect = False
        Me.o_system_list.Name = StringDecoder.DecodeString(13930)
        Me.o_system_list.RowHeadersVisible = False
        Me.o_system_list.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.o_system_list.Size = New System.Drawing.Size(103, 135)
        Me.o_system_list.TabIndex = 1169
        Me.o_system_list.Visible = False
        '
        'DataGridViewTextBoxColumn55
        '
        Me.DataGridViewTextBoxColumn55.HeaderText = StringDecoder.DecodeString(13957)
        Me.DataGridViewTextBoxColumn55.Name = StringDecoder.DecodeString(13966)
        '
        'DataGridViewTextBoxColumn56
        '
        Me.DataGridViewTextBoxColumn56.HeaderText = StringDecoder.DecodeString(13524)
        Me.DataGridViewTextBoxColumn56.Name = StringDecoder.DecodeString(14021)
        Me.DataGridViewTextBoxColumn56.Width = 30
        '
        'DataGridViewTextBoxColumn57
        '
        Me.DataGridViewTextBoxColumn57.HeaderText = StringDecoder.DecodeString(14076)
        Me.DataGridViewTextBoxColumn57.Name = StringDecoder.DecodeString(14111)
        '
        'o_node_command_options
        '
        Me.o_node_command_options.FormattingEnabled = True
        Me.o_node_command_options.Location = New System.Drawing.Point(564, 436)
        Me.o_node_command_options.Margin = New System.Windows.Forms.Padding(2)
        Me.o_node_command_options.Name = StringDecoder.DecodeString(14166)
        Me.o_node_command_options.Size = New System.Drawing.Size(146, 43)
        Me.o_node_command_options.TabIndex = 1168
        Me.o_node_command_options.Visible = False
        '
        'Panel6
        '
        Me.Panel6.Controls.Add(Me.Label171)
        Me.Panel6.Controls.Add(Me.msgwheel_distribution_lists)
        Me.Panel6.Location = New System.Drawing.Point(857, 474)
        Me.Panel6.Name = StringDecoder.DecodeString(14211)
        Me.Panel6.Size = New System.Drawing.Size(204, 52)
        Me.Panel6.TabIndex = 1170
        Me.Panel6.Visible = False
        '
        'Label171
        '
        Me.Label171.AutoSize = True
        Me.Label171.Font = New System.Drawing.Font(StringDecoder.DecodeString(13139), 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label171.Location = New System.Drawing.Point(3, 3)
        Me.Label171.Name = StringDecoder.DecodeString(14224)
        Me.Label171.Size = New System.Drawing.Size(198, 16)
        Me.Label171.TabIndex = 1156
        Me.Label171.Text = StringDecoder.DecodeString(14241)
        '
        'ListBox1
        '
        Me.ListBox1.FormattingEnabled = True
        Me.ListBox1.Location = New System.Drawing.Point(34, 515)
        Me.ListBox1.Name = StringDecoder.DecodeString(14296)
        Me.ListBox1.Size = New System.Drawing.Size(292, 56)
        Me.ListBox1.TabIndex = 1171
        Me.ListBox1.Visible = False
        '
        'o_device_command_list
        '
        Me.o_device_command_list.AllowUserToResizeColumns = False
        Me.o_device_command_list.AllowUserToResizeRows = False
        Me.o_device_command_list.CausesValidation = False
        Me.o_device_command_list.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.o_device_command_list.ColumnHeadersVisible = False
        Me.o_device_command_list.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn50, Me.DataGridViewTextBoxColumn51, Me.DataGridViewTextBoxColumn52, Me.DataGridViewTextBoxColumn53, Me.DataGridViewTextBoxColumn54, Me.Column15, Me.Column19, Me.Column31, Me.Column44, Me.Column70, Me.Column84, Me.Column85, Me.Column97, Me.Column98})
        Me.o_device_command_list.EnableHeadersVisualStyles = False
        Me.o_device_command_list.Location = New System.Drawing.Point(12, 267)
        Me.o_device_command_list.Margin = New System.Windows.Forms.Padding(2)
        Me.o_device_command_list.MultiSelect = False
        Me.o_device_command_list.Name = StringDecoder.DecodeString(14313)
        Me.o_device_command_list.RowHeadersVisible = False
        Me.o_device_command_list.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.o_device_command_list.Size = New System.Drawing.Size(99, 135)
        Me.o_device_command_list.TabIndex = 1163
        Me.o_device_command_list.Visible = False
        '
        'Column82
        '
        Me.Column82.HeaderText = StringDecoder.DecodeString(14356)
        Me.Column82.Name = StringDecoder.DecodeString(14385)
        '
        'o_config_list
        '
        Me.o_config_list.AllowUserToResizeColumns = False
        Me.o_config_list.AllowUserToResizeRows = False
        Me.o_config_list.CausesValidation = False
        Me.o_config_list.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.o_config_list.ColumnHeadersVisible = False
        Me.o_config_list.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn40, Me.DataGridViewTextBoxColumn41, Me.DataGridViewTextBoxColumn42})
        Me.o_config_list.EnableHeadersVisualStyles = False
        Me.o_config_list.Location = New System.Drawing.Point(835, 243)
        Me.o_config_list.Margin = New System.Windows.Forms.Padding(2)
        Me.o_config_list.MultiSelect = False
        Me.o_config_list.Name = StringDecoder.DecodeString(14402)
        Me.o_config_list.RowHeadersVisible = False
        Me.o_config_list.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.o_config_list.Size = New System.Drawing.Size(106, 119)
        Me.o_config_list.TabIndex = 1165
        Me.o_config_list.Visible = False
        '
        'DataGridViewTextBoxColumn40
        '
        Me.DataGridViewTextBoxColumn40.HeaderText = StringDecoder.DecodeString(13957)
        Me.DataGridViewTextBoxColumn40.Name = StringDecoder.DecodeString(14429)
        '
        'DataGridViewTextBoxColumn41
        '
        Me.DataGridViewTextBoxColumn41.HeaderText = StringDecoder.DecodeString(13524)
        Me.DataGridViewTextBoxColumn41.Name = StringDecoder.DecodeString(14484)
        '
        'DataGridViewTextBoxColumn42
        '
        Me.DataGridViewTextBoxColumn42.HeaderText = StringDecoder.DecodeString(14076)
        Me.DataGridViewTextBoxColumn42.Name = StringDecoder.DecodeString(14539)
        '
        'o_email_list
        '
        Me.o_email_list.AllowUserToResizeColumns = False
        Me.o_email_list.AllowUserToResizeRows = False
        Me.o_email_list.CausesValidation = False
        Me.o_email_list.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.o_email_list.ColumnHeadersVisible = False
        Me.o_email_list.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn43, Me.DataGridViewTextBoxColumn44, Me.DataGridViewTextBoxColumn45, Me.DataGridViewTextBoxColumn46, Me.DataGridViewTextBoxColumn47, Me.DataGridViewTextBoxColumn48, Me.DataGridViewTextBoxColumn49})
        Me.o_email_list.EnableHeadersVisualStyles = False
        Me.o_email_list.Location = New System.Drawing.Point(688, 11)
        Me.o_email_list.Margin = New System.Windows.Forms.Padding(2)
        Me.o_email_list.MultiSelect = False
        Me.o_email_list.Name = StringDecoder.DecodeString(14594)
        Me.o_email_list.RowHeadersVisible = False
        Me.o_email_list.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.o_email_list.Size = New System.Drawing.Size(106, 107)
        Me.o_email_list.TabIndex = 1164
        Me.o_email_list.Visible = False
        '
        'DataGridViewTextBoxColumn43
        '
        Me.DataGridViewTextBoxColumn43.HeaderText = StringDecoder.DecodeString(13113)
        Me.DataGridViewTextBoxColumn43.Name = StringDecoder.DecodeString(14619)
        '
        'DataGridViewTextBoxColumn44
        '
        Me.DataGridViewTextBoxColumn44.HeaderText = StringDecoder.DecodeString(13590)
        Me.DataGridViewTextBoxColumn44.Name = StringDecoder.DecodeString(14674)
        '
        'DataGridViewTextBoxColumn45
        '
        Me.DataGridViewTextBoxColumn45.HeaderText = StringDecoder.DecodeString(13957)
        Me.DataGridViewTextBoxColumn45.Name = StringDecoder.DecodeString(14729)
        Me.DataGridViewTextBoxColumn45.Width = 30
        '
        'DataGridViewTextBoxColumn46
        '
        Me.DataGridViewTextBoxColumn46.HeaderText = StringDecoder.DecodeString(12864)
        Me.DataGridViewTextBoxColumn46.Name = StringDecoder.DecodeString(14784)
        '
        'DataGridViewTextBoxColumn47
        '
        Me.DataGridViewTextBoxColumn47.HeaderText = StringDecoder.DecodeString(14839)
        Me.DataGridViewTextBoxColumn47.Name = StringDecoder.DecodeString(14854)
        '
        'DataGridViewTextBoxColumn48
        '
        Me.DataGridViewTextBoxColumn48.HeaderText = StringDecoder.DecodeString(14909)
        Me.DataGridViewTextBoxColumn48.Name = StringDecoder.DecodeString(14936)
        '
        'DataGridViewTextBoxColumn49
        '
        Me.DataGridViewTextBoxColumn49.HeaderText = StringDecoder.DecodeString(13632)
        Me.DataGridViewTextBoxColumn49.Name = StringDecoder.DecodeString(14991)
        '
        'o_controller_list
        '
        Me.o_controller_list.AllowUserToResizeColumns = False
        Me.o_controller_list.AllowUserToResizeRows = False
        Me.o_controller_list.CausesValidation = False
        Me.o_controller_list.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.o_controller_list.ColumnHeadersVisible = False
        Me.o_controller_list.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.o_controller_id, Me.o_controller_vendor, Me.o_controller_ip_address, Me.Column62, Me.Column72, Me.Column75, Me.Column76})
        Me.o_controller_list.EnableHeadersVisualStyles = False
        Me.o_controller_list.Location = New System.Drawing.Point(801, 11)
        Me.o_controller_list.Margin = New System.Windows.Forms.Padding(2)
        Me.o_controller_list.MultiSelect = False
        Me.o_controller_list.Name = StringDecoder.DecodeString(15046)
        Me.o_controller_list.RowHeadersVisible = False
        Me.o_controller_list.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.o_controller_list.Size = New System.Drawing.Size(140, 107)
        Me.o_controller_list.TabIndex = 1161
        Me.o_controller_list.Visible = False
        '
        'o_controller_id
        '
        Me.o_controller_id.HeaderText = StringDecoder.DecodeString(13235)
        Me.o_controller_id.Name = StringDecoder.DecodeString(15081)
        '
        'o_controller_vendor
        '
        Me.o_controller_vendor.HeaderText = StringDecoder.DecodeString(8192)
        Me.o_controller_vendor.Name = StringDecoder.DecodeString(15112)
        '
        'o_controller_ip_address
        '
        Me.o_controller_ip_address.HeaderText = StringDecoder.DecodeString(15151)
        Me.o_controller_ip_address.Name = StringDecoder.DecodeString(15172)
        '
        'Column62
        '
        Me.Column62.HeaderText = StringDecoder.DecodeString(13317)
        Me.Column62.Name = StringDecoder.DecodeString(15219)
        '
        'Column72
        '
        Me.Column72.HeaderText = StringDecoder.DecodeString(15236)
        Me.Column72.Name = StringDecoder.DecodeString(15267)
        '
        'Column75
        '
        Me.Column75.HeaderText = StringDecoder.DecodeString(15284)
        Me.Column75.Name = StringDecoder.DecodeString(15317)
        '
        'Column76
        '
        Me.Column76.HeaderText = StringDecoder.DecodeString(13748)
        Me.Column76.Name = StringDecoder.DecodeString(15334)
        '
        'o_category_list
        '
        Me.o_category_list.AllowUserToResizeColumns = False
        Me.o_category_list.AllowUserToResizeRows = False
        Me.o_category_list.CausesValidation = False
        Me.o_category_list.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.o_category_list.ColumnHeadersVisible = False
        Me.o_category_list.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.x_category_name, Me.x_wallpaper_image_file_name, Me.Column82})
        Me.o_category_list.EnableHeadersVisualStyles = False
        Me.o_category_list.Location = New System.Drawing.Point(403, 267)
        Me.o_category_list.Margin = New System.Windows.Forms.Padding(2)
        Me.o_category_list.MultiSelect = False
        Me.o_category_list.Name = StringDecoder.DecodeString(15351)
        Me.o_category_list.RowHeadersVisible = False
        Me.o_category_list.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.o_category_list.Size = New System.Drawing.Size(108, 124)
        Me.o_category_list.TabIndex = 1162
        Me.o_category_list.Visible = False
        '
        'x_category_name
        '
        Me.x_category_name.HeaderText = StringDecoder.DecodeString(15382)
        Me.x_category_name.Name = StringDecoder.DecodeString(15409)
        '
        'x_wallpaper_image_file_name
        '
        Me.x_wallpaper_image_file_name.HeaderText = StringDecoder.DecodeString(15440)
        Me.x_wallpaper_image_file_name.Name = StringDecoder.DecodeString(15469)
        '
        'o_node_list
        '
        Me.o_node_list.AllowUserToResizeColumns = False
        Me.o_node_list.AllowUserToResizeRows = False
        Me.o_node_list.CausesValidation = False
        Me.o_node_list.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.o_node_list.ColumnHeadersVisible = False
        Me.o_node_list.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.o_custom_name, Me.o_default_name, Me.o_custom_location, Me.o_command_class, Me.o_reference_id, Me.o_node_id, Me.o_type_string, Me.o_value, Me.o_current_status, Me.o_hidden, Me.o_is_device, Me.o_is_node, Me.o_relationship, Me.o_cagegory, Me.o_last_change, Me.o_last_update, Me.o_updated, Me.o_ack, Me.o_device_override, Me.o_device_mfg_name, Me.o_device_mfg_id, Me.o_device_mfg_product_type, Me.o_device_mfg_product_id, Me.o_customer_category, Me.o_allow_remote_control, Me.o_device_wallpaper_image_filename, Me.o_category_wallpaper_image_filename, Me.o_system_category, Me.o_ip_userid, Me.o_ip_password, Me.o_zwave_interview_status, Me.o_dashboard_value_display, Me.Column16, Me.Column17, Me.Column24, Me.Column25, Me.Column26, Me.Column28, Me.Column32, Me.Column35, Me.default_value, Me.cust_dev_parm1, Me.cust_dev_parm2, Me.cust_dev_parm3, Me.cust_dev_parm4, Me.cust_dev_parm5, Me.Column69, Me.Column77, Me.Column78, Me.Column81, Me.Column83, Me.Column88, Me.Column92, Me.Column95, Me.Column100, Me.Column2, Me.Column3, Me.Column4, Me.Column114, Me.Column115, Me.Column116, Me.Column200, Me.Column201})
        Me.o_node_list.EnableHeadersVisualStyles = False
        Me.o_node_list.Location = New System.Drawing.Point(138, 11)
        Me.o_node_list.MultiSelect = False
        Me.o_node_list.Name = StringDecoder.DecodeString(15524)
        Me.o_node_list.RowHeadersVisible = False
        Me.o_node_list.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.o_node_list.Size = New System.Drawing.Size(126, 119)
        Me.o_node_list.TabIndex = 1158
        Me.o_node_list.Visible = False
        '
        'o_custom_name
        '
        Me.o_custom_name.HeaderText = StringDecoder.DecodeString(15547)
        Me.o_custom_name.Name = StringDecoder.DecodeString(15570)
        Me.o_custom_name.Width = 50
        '
        'o_default_name
        '
        Me.o_default_name.HeaderText = StringDecoder.DecodeString(15597)
        Me.o_default_name.Name = StringDecoder.DecodeString(15622)
        Me.o_default_name.Width = 50
        '
        'o_custom_location
        '
        Me.o_custom_location.HeaderText = StringDecoder.DecodeString(15651)
        Me.o_custom_location.Name = StringDecoder.DecodeString(15668)
        Me.o_custom_location.Width = 50
        '
        'o_command_class
        '
        Me.o_command_class.HeaderText = StringDecoder.DecodeString(12239)
        Me.o_command_class.Name = StringDecoder.DecodeString(15703)
        Me.o_command_class.Width = 50
        '
        'o_reference_id
        '
        Me.o_reference_id.HeaderText = StringDecoder.DecodeString(15734)
        Me.o_reference_id.Name = StringDecoder.DecodeString(15747)
        Me.o_reference_id.Width = 50
        '
        'o_node_id
        '
        Me.o_node_id.HeaderText = StringDecoder.DecodeString(15776)
        Me.o_node_id.Name = StringDecoder.DecodeString(15791)
        Me.o_node_id.Width = 50
        '
        'o_type_string
        '
        Me.o_type_string.HeaderText = StringDecoder.DecodeString(15810)
        Me.o_type_string.Name = StringDecoder.DecodeString(15833)
        '
        'o_value
        '
        Me.o_value.HeaderText = StringDecoder.DecodeString(13524)
        Me.o_value.Name = StringDecoder.DecodeString(15860)
        Me.o_value.Width = 50
        '
        'o_current_status
        '
        Me.o_current_status.HeaderText = StringDecoder.DecodeString(15875)
        Me.o_current_status.Name = StringDecoder.DecodeString(15904)
        '
        'o_hidden
        '
        Me.o_hidden.HeaderText = StringDecoder.DecodeString(15937)
        Me.o_hidden.Name = StringDecoder.DecodeString(15950)
        Me.o_hidden.Width = 25
        '
        'o_is_device
        '
        Me.o_is_device.HeaderText = StringDecoder.DecodeString(15967)
        Me.o_is_device.Name = StringDecoder.DecodeString(15984)
        Me.o_is_device.Width = 30
        '
        'o_is_node
        '
        Me.o_is_node.HeaderText = StringDecoder.DecodeString(16007)
        Me.o_is_node.Name = StringDecoder.DecodeString(16020)
        Me.o_is_node.Width = 30
        '
        'o_relationship
        '
        Me.o_relationship.HeaderText = StringDecoder.DecodeString(16039)
        Me.o_relationship.Name = StringDecoder.DecodeString(16064)
        Me.o_relationship.Width = 50
        '
        'o_cagegory
        '
        Me.o_cagegory.HeaderText = StringDecoder.DecodeString(12067)
        Me.o_cagegory.Name = StringDecoder.DecodeString(16093)
        '
        'o_last_change
        '
        Me.o_last_change.HeaderText = StringDecoder.DecodeString(16114)
        Me.o_last_change.Name = StringDecoder.DecodeString(16137)
        Me.o_last_change.Width = 50
        '
        'o_last_update
        '
        Me.o_last_update.HeaderText = StringDecoder.DecodeString(16164)
        Me.o_last_update.Name = StringDecoder.DecodeString(16187)
        Me.o_last_update.Width = 50
        '
        'o_updated
        '
        Me.o_updated.HeaderText = StringDecoder.DecodeString(16214)
        Me.o_updated.Name = StringDecoder.DecodeString(16253)
        Me.o_updated.Width = 40
        '
        'o_ack
        '
        Me.o_ack.HeaderText = StringDecoder.DecodeString(16272)
        Me.o_ack.Name = StringDecoder.DecodeString(16297)
        Me.o_ack.Width = 40
        '
        'o_device_override
        '
        Me.o_device_override.HeaderText = StringDecoder.DecodeString(16308)
        Me.o_device_override.Name = StringDecoder.DecodeString(16333)
        Me.o_device_override.Width = 25
        '
        'o_device_mfg_name
        '
        Me.o_device_mfg_name.HeaderText = StringDecoder.DecodeString(16368)
        Me.o_device_mfg_name.Name = StringDecoder.DecodeString(16387)
        '
        'o_device_mfg_id
        '
        Me.o_device_mfg_id.HeaderText = StringDecoder.DecodeString(16422)
        Me.o_device_mfg_id.Name = StringDecoder.DecodeString(16437)
        '
        'o_device_mfg_product_type
        '
        Me.o_device_mfg_product_type.HeaderText = StringDecoder.DecodeString(16468)
        Me.o_device_mfg_product_type.Name = StringDecoder.DecodeString(16497)
        '
        'o_device_mfg_product_id
        '
        Me.o_device_mfg_product_id.HeaderText = StringDecoder.DecodeString(16548)
        Me.o_device_mfg_product_id.Name = StringDecoder.DecodeString(16573)
        '
        'o_customer_category
        '
        Me.o_customer_category.HeaderText = StringDecoder.DecodeString(16620)
        Me.o_customer_category.Name = StringDecoder.DecodeString(16655)
        '
        'o_allow_remote_control
        '
        Me.o_allow_remote_control.HeaderText = StringDecoder.DecodeString(16694)
        Me.o_allow_remote_control.Name = StringDecoder.DecodeString(16717)
        '
        'o_device_wallpaper_image_filename
        '
        Me.o_device_wallpaper_image_filename.HeaderText = StringDecoder.DecodeString(16762)
        Me.o_device_wallpaper_image_filename.Name = StringDecoder.DecodeString(16805)
        '
        'o_category_wallpaper_image_filename
        '
        Me.o_category_wallpaper_image_filename.HeaderText = StringDecoder.DecodeString(16872)
        Me.o_category_wallpaper_image_filename.Name = StringDecoder.DecodeString(16937)
        '
        'o_system_category
        '
        Me.o_system_category.HeaderText = StringDecoder.DecodeString(17008)
        Me.o_system_category.Name = StringDecoder.DecodeString(17039)
        '
        'o_ip_userid
        '
        Me.o_ip_userid.HeaderText = StringDecoder.DecodeString(17074)
        Me.o_ip_userid.Name = StringDecoder.DecodeString(17093)
        '
        'o_ip_password
        '
        Me.o_ip_password.HeaderText = StringDecoder.DecodeString(17116)
        Me.o_ip_password.Name = StringDecoder.DecodeString(17139)
        '
        'o_zwave_interview_status
        '
        Me.o_zwave_interview_status.HeaderText = StringDecoder.DecodeString(17166)
        Me.o_zwave_interview_status.Name = StringDecoder.DecodeString(17199)
        '
        'o_dashboard_value_display
        '
        Me.o_dashboard_value_display.HeaderText = StringDecoder.DecodeString(12776)
        Me.o_dashboard_value_display.Name = StringDecoder.DecodeString(17248)
        '
        'Column16
        '
        Me.Column16.HeaderText = StringDecoder.DecodeString(12441)
        Me.Column16.Name = StringDecoder.DecodeString(17299)
        '
        'Column17
        '
        Me.Column17.HeaderText = StringDecoder.DecodeString(12489)
        Me.Column17.Name = StringDecoder.DecodeString(17316)
        '
        'Column24
        '
        Me.Column24.HeaderText = StringDecoder.DecodeString(17333)
        Me.Column24.Name = StringDecoder.DecodeString(17358)
        '
        'Column25
        '
        Me.Column25.HeaderText = StringDecoder.DecodeString(17375)
        Me.Column25.Name = StringDecoder.DecodeString(17414)
        '
        'Column26
        '
        Me.Column26.HeaderText = StringDecoder.DecodeString(13071)
        Me.Column26.Name = StringDecoder.DecodeString(17431)
        '
        'Column28
        '
        Me.Column28.HeaderText = StringDecoder.DecodeString(17448)
        Me.Column28.Name = StringDecoder.DecodeString(17465)
        '
        'Column32
        '
        Me.Column32.HeaderText = StringDecoder.DecodeString(17482)
        Me.Column32.Name = StringDecoder.DecodeString(17503)
        '
        'Column35
        '
        Me.Column35.HeaderText = StringDecoder.DecodeString(17520)
        Me.Column35.Name = StringDecoder.DecodeString(17549)
        '
        'default_value
        '
        Me.default_value.HeaderText = StringDecoder.DecodeString(17566)
        Me.default_value.Name = StringDecoder.DecodeString(17593)
        '
        'cust_dev_parm1
        '
        Me.cust_dev_parm1.HeaderText = StringDecoder.DecodeString(17620)
        Me.cust_dev_parm1.Name = StringDecoder.DecodeString(17655)
        '
        'cust_dev_parm2
        '
        Me.cust_dev_parm2.HeaderText = StringDecoder.DecodeString(17684)
        Me.cust_dev_parm2.Name = StringDecoder.DecodeString(17719)
        '
        'cust_dev_parm3
        '
        Me.cust_dev_parm3.HeaderText = StringDecoder.DecodeString(17748)
        Me.cust_dev_parm3.Name = StringDecoder.DecodeString(17748)
        '
        'cust_dev_parm4
        '
        Me.cust_dev_parm4.HeaderText = StringDecoder.DecodeString(17777)
        Me.cust_dev_parm4.Name = StringDecoder.DecodeString(17777)
        '
        'cust_dev_parm5
        '
        Me.cust_dev_parm5.HeaderText = StringDecoder.DecodeString(17806)
        Me.cust_dev_parm5.Name = StringDecoder.DecodeString(17806)
        '
        'Column69
        '
        Me.Column69.HeaderText = StringDecoder.DecodeString(13748)
        Me.Column69.Name = StringDecoder.DecodeString(17835)
        '
        'Column77
        '
        Me.Column77.HeaderText = StringDecoder.DecodeString(17852)
        Me.Column77.Name = StringDecoder.DecodeString(17875)
        '
        'Column78
        '
        Me.Column78.HeaderText = StringDecoder.DecodeString(17892)
        Me.Column78.Name = StringDecoder.DecodeString(17917)
        '
        'Column81
        '
        Me.Column81.HeaderText = StringDecoder.DecodeString(17934)
        Me.Column81.Name = StringDecoder.DecodeString(17953)
        '
        'Column83
        '
        Me.Column83.HeaderText = StringDecoder.DecodeString(14356)
        Me.Column83.Name = StringDecoder.DecodeString(17970)
        '
        'Column88
        '
        Me.Column88.HeaderText = StringDecoder.DecodeString(17987)
        Me.Column88.Name = StringDecoder.DecodeString(18018)
        '
        'Column92
        '
        Me.Column92.HeaderText = StringDecoder.DecodeString(18035)
        Me.Column92.Name = StringDecoder.DecodeString(18074)
        '
        'Column95
        '
        Me.Column95.HeaderText = StringDecoder.DecodeString(18091)
        Me.Column95.Name = StringDecoder.DecodeString(18126)
        '
        'Column100
        '
        Me.Column100.HeaderText = StringDecoder.DecodeString(18143)
        Me.Column100.Name = StringDecoder.DecodeString(18164)
        '
        'Column2
        '
        Me.Column2.HeaderText = StringDecoder.DecodeString(18183)
        Me.Column2.Name = StringDecoder.DecodeString(18204)
        '
        'Column3
        '
        Me.Column3.HeaderText = StringDecoder.DecodeString(18219)
        Me.Column3.Name = StringDecoder.DecodeString(18242)
        '
        'Column4
        '
        Me.Column4.HeaderText = StringDecoder.DecodeString(18257)
        Me.Column4.Name = StringDecoder.DecodeString(18270)
        '
        'Column114
        '
        Me.Column114.HeaderText = StringDecoder.DecodeString(18285)
        Me.Column114.Name = StringDecoder.DecodeString(18322)
        '
        'Column115
        '
        Me.Column115.HeaderText = StringDecoder.DecodeString(18341)
        Me.Column115.Name = StringDecoder.DecodeString(18378)
        '
        'Column116
        '
        Me.Column116.HeaderText = StringDecoder.DecodeString(18397)
        Me.Column116.Name = StringDecoder.DecodeString(18432)
        '
        'Column200
        '
        Me.Column200.HeaderText = StringDecoder.DecodeString(18451)
        Me.Column200.Name = StringDecoder.DecodeString(18482)
        '
        'Column201
        '
        Me.Column201.HeaderText = StringDecoder.DecodeString(18501)
        Me.Column201.Name = StringDecoder.DecodeString(18530)
        '
        'o_event_list
        '
        Me.o_event_list.AllowUserToResizeColumns = False
        Me.o_event_list.AllowUserToResizeRows = False
        Me.o_event_list.CausesValidation = False
        Me.o_event_list.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.o_event_list.ColumnHeadersVisible = False
        Me.o_event_list.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column0, Me.Column12, Me.Column13, Me.Column14, Me.Column18, Me.Column20, Me.Column21, Me.Column22, Me.Column23, Me.Column27, Me.Column29, Me.Column30, Me.Column33, Me.Column36, Me.Column37, Me.Column38, Me.Column39, Me.Column40, Me.Column41, Me.Column42, Me.Column43, Me.Column45, Me.Column49, Me.Column50, Me.Column51, Me.Column52, Me.Column53, Me.Column54, Me.Column55, Me.Column56, Me.Column57, Me.Column59, Me.Column60, Me.Column61, Me.Column71, Me.Column73, Me.Column74, Me.Column86, Me.Column87, Me.Column91, Me.Column94, Me.Column96, Me.Column99, Me.Column101, Me.Column102, Me.Column103, Me.Column104, Me.Column105, Me.Column106, Me.Column107, Me.Column108, Me.Column109, Me.Column110, Me.Column111, Me.Column112, Me.Column113, Me.Column168, Me.Column169})
        Me.o_event_list.EnableHeadersVisualStyles = False
        Me.o_event_list.Location = New System.Drawing.Point(281, 12)
        Me.o_event_list.Margin = New System.Windows.Forms.Padding(2)
        Me.o_event_list.MultiSelect = False
        Me.o_event_list.Name = StringDecoder.DecodeString(18549)
        Me.o_event_list.RowHeadersVisible = False
        Me.o_event_list.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.o_event_list.Size = New System.Drawing.Size(98, 118)
        Me.o_event_list.TabIndex = 1160
        Me.o_event_list.Visible = False
        '
        'Column0
        '
        Me.Column0.HeaderText = StringDecoder.DecodeString(18574)
        Me.Column0.Name = StringDecoder.DecodeString(18591)
        '
        'Column12
        '
        Me.Column12.HeaderText = StringDecoder.DecodeString(18606)
        Me.Column12.Name = StringDecoder.DecodeString(18606)
        '
        'Column13
        '
        Me.Column13.HeaderText = StringDecoder.DecodeString(18623)
        Me.Column13.Name = StringDecoder.DecodeString(18623)
        '
        'Column14
        '
        Me.Column14.HeaderText = StringDecoder.DecodeString(18640)
        Me.Column14.Name = StringDecoder.DecodeString(18640)
        '
        'Column18
        '
        Me.Column18.HeaderText = StringDecoder.DecodeString(18657)
        Me.Column18.Name = StringDecoder.DecodeString(18657)
        '
        'Column20
        '
        Me.Column20.HeaderText = StringDecoder.DecodeString(18674)
        Me.Column20.Name = StringDecoder.DecodeString(18674)
        '
        'Column21
        '
        Me.Column21.HeaderText = StringDecoder.DecodeString(18691)
        Me.Column21.Name = StringDecoder.DecodeString(18691)
        '
        'Column22
        '
        Me.Column22.HeaderText = StringDecoder.DecodeString(18708)
        Me.Column22.Name = StringDecoder.DecodeString(18708)
        '
        'Column23
        '
        Me.Column23.HeaderText = StringDecoder.DecodeString(18725)
        Me.Column23.Name = StringDecoder.DecodeString(18725)
        '
        'Column27
        '
        Me.Column27.HeaderText = StringDecoder.DecodeString(18742)
        Me.Column27.Name = StringDecoder.DecodeString(18742)
        '
        'Column29
        '
        Me.Column29.HeaderText = StringDecoder.DecodeString(18759)
        Me.Column29.Name = StringDecoder.DecodeString(18759)
        '
        'Column30
        '
        Me.Column30.HeaderText = StringDecoder.DecodeString(18776)
        Me.Column30.Name = StringDecoder.DecodeString(18776)
        '
        'Column33
        '
        Me.Column33.HeaderText = StringDecoder.DecodeString(18793)
        Me.Column33.Name = StringDecoder.DecodeString(18793)
        '
        'Column36
        '
        Me.Column36.HeaderText = StringDecoder.DecodeString(18810)
        Me.Column36.Name = StringDecoder.DecodeString(18810)
        '
        'Column37
        '
        Me.Column37.HeaderText = StringDecoder.DecodeString(18827)
        Me.Column37.Name = StringDecoder.DecodeString(18827)
        '
        'Column38
        '
        Me.Column38.HeaderText = StringDecoder.DecodeString(18844)
        Me.Column38.Name = StringDecoder.DecodeString(18863)
        '
        'Column39
        '
        Me.Column39.HeaderText = StringDecoder.DecodeString(18880)
        Me.Column39.Name = StringDecoder.DecodeString(18880)
        '
        'Column40
        '
        Me.Column40.HeaderText = StringDecoder.DecodeString(18897)
        Me.Column40.Name = StringDecoder.DecodeString(18897)
        '
        'Column41
        '
        Me.Column41.HeaderText = StringDecoder.DecodeString(18914)
        Me.Column41.Name = StringDecoder.DecodeString(18914)
        '
        'Column42
        '
        Me.Column42.HeaderText = StringDecoder.DecodeString(18931)
        Me.Column42.Name = StringDecoder.DecodeString(18931)
        '
        'Column43
        '
        Me.Column43.HeaderText = StringDecoder.DecodeString(18948)
        Me.Column43.Name = StringDecoder.DecodeString(18948)
        '
        'Column45
        '
        Me.Column45.HeaderText = StringDecoder.DecodeString(18965)
        Me.Column45.Name = StringDecoder.DecodeString(18965)
        '
        'Column49
        '
        Me.Column49.HeaderText = StringDecoder.DecodeString(18982)
        Me.Column49.Name = StringDecoder.DecodeString(18982)
        '
        'Column50
        '
        Me.Column50.HeaderText = StringDecoder.DecodeString(18999)
        Me.Column50.Name = StringDecoder.DecodeString(18999)
        '
        'Column51
        '
        Me.Column51.HeaderText = StringDecoder.DecodeString(19016)
        Me.Column51.Name = StringDecoder.DecodeString(19016)
        '
        'Column52
        '
        Me.Column52.HeaderText = StringDecoder.DecodeString(19033)
        Me.Column52.Name = StringDecoder.DecodeString(19052)
        '
        'Column53
        '
        Me.Column53.HeaderText = StringDecoder.DecodeString(19069)
        Me.Column53.Name = StringDecoder.DecodeString(19069)
        '
        'Column54
        '
        Me.Column54.HeaderText = StringDecoder.DecodeString(19086)
        Me.Column54.Name = StringDecoder.DecodeString(19086)
        '
        'Column55
        '
        Me.Column55.HeaderText = StringDecoder.DecodeString(19103)
        Me.Column55.Name = StringDecoder.DecodeString(19103)
        '
        'Column56
        '
        Me.Column56.HeaderText = StringDecoder.DecodeString(19120)
        Me.Column56.Name = StringDecoder.DecodeString(19120)
        '
        'Column57
        '
        Me.Column57.HeaderText = StringDecoder.DecodeString(19137)
        Me.Column57.Name = StringDecoder.DecodeString(19137)
        '
        'Column59
        '
        Me.Column59.HeaderText = StringDecoder.DecodeString(19154)
        Me.Column59.Name = StringDecoder.DecodeString(19154)
        '
        'Column60
        '
        Me.Column60.HeaderText = StringDecoder.DecodeString(19171)
        Me.Column60.Name = StringDecoder.DecodeString(19171)
        '
        'Column61
        '
        Me.Column61.HeaderText = StringDecoder.DecodeString(19188)
        Me.Column61.Name = StringDecoder.DecodeString(19188)
        '
        'Column71
        '
        Me.Column71.HeaderText = StringDecoder.DecodeString(19205)
        Me.Column71.Name = StringDecoder.DecodeString(19205)
        '
        'Column73
        '
        Me.Column73.HeaderText = StringDecoder.DecodeString(19222)
        Me.Column73.Name = StringDecoder.DecodeString(19222)
        '
        'Column74
        '
        Me.Column74.HeaderText = StringDecoder.DecodeString(19239)
        Me.Column74.Name = StringDecoder.DecodeString(19239)
        '
        'Column86
        '
        Me.Column86.HeaderText = StringDecoder.DecodeString(19256)
        Me.Column86.Name = StringDecoder.DecodeString(19256)
        '
        'Column87
        '
        Me.Column87.HeaderText = StringDecoder.DecodeString(19273)
        Me.Column87.Name = StringDecoder.DecodeString(19273)
        '
        'Column91
        '
        Me.Column91.HeaderText = StringDecoder.DecodeString(19290)
        Me.Column91.Name = StringDecoder.DecodeString(19290)
        '
        'Column94
        '
        Me.Column94.HeaderText = StringDecoder.DecodeString(19307)
        Me.Column94.Name = StringDecoder.DecodeString(19307)
        '
        'Column96
        '
        Me.Column96.HeaderText = StringDecoder.DecodeString(19324)
        Me.Column96.Name = StringDecoder.DecodeString(19324)
        '
        'Column99
        '
        Me.Column99.HeaderText = StringDecoder.DecodeString(19341)
        Me.Column99.Name = StringDecoder.DecodeString(19341)
        '
        'Column101
        '
        Me.Column101.HeaderText = StringDecoder.DecodeString(19358)
        Me.Column101.Name = StringDecoder.DecodeString(19358)
        '
        'Column102
        '
        Me.Column102.HeaderText = StringDecoder.DecodeString(19377)
        Me.Column102.Name = StringDecoder.DecodeString(19377)
        '
        'Column103
        '
        Me.Column103.HeaderText = StringDecoder.DecodeString(19396)
        Me.Column103.Name = StringDecoder.DecodeString(19396)
        '
        'Column104
        '
        Me.Column104.HeaderText = StringDecoder.DecodeString(19415)
        Me.Column104.Name = StringDecoder.DecodeString(19415)
        '
        'Column105
        '
        Me.Column105.HeaderText = StringDecoder.DecodeString(19434)
        Me.Column105.Name = StringDecoder.DecodeString(19434)
        '
        'Column106
        '
        Me.Column106.HeaderText = StringDecoder.DecodeString(19453)
        Me.Column106.Name = StringDecoder.DecodeString(19453)
        '
        'Column107
        '
        Me.Column107.HeaderText = StringDecoder.DecodeString(19472)
        Me.Column107.Name = StringDecoder.DecodeString(19472)
        '
        'Column108
        '
        Me.Column108.HeaderText = StringDecoder.DecodeString(19491)
        Me.Column108.Name = StringDecoder.DecodeString(19491)
        '
        'Column109
        '
        Me.Column109.HeaderText = StringDecoder.DecodeString(19510)
        Me.Column109.Name = StringDecoder.DecodeString(19510)
        '
        'Column110
        '
        Me.Column110.HeaderText = StringDecoder.DecodeString(19529)
        Me.Column110.Name = StringDecoder.DecodeString(19529)
        '
        'Column111
        '
        Me.Column111.HeaderText = StringDecoder.DecodeString(19548)
        Me.Column111.Name = StringDecoder.DecodeString(19548)
        '
        'Column112
        '
        Me.Column112.HeaderText = StringDecoder.DecodeString(19567)
        Me.Column112.Name = StringDecoder.DecodeString(19567)
        '
        'Column113
        '
        Me.Column113.HeaderText = StringDecoder.DecodeString(19586)
        Me.Column113.Name = StringDecoder.DecodeString(19633)
        '
        'Column168
        '
        Me.Column168.HeaderText = StringDecoder.DecodeString(19652)
        Me.Column168.Name = StringDecoder.DecodeString(19691)
        '
        'Column169
        '
        Me.Column169.HeaderText = StringDecoder.DecodeString(19710)
        Me.Column169.Name = StringDecoder.DecodeString(19753)
        '
        'o_device_specification
        '
        Me.o_device_specification.AllowUserToResizeColumns = False
        Me.o_device_specification.AllowUserToResizeRows = False
        Me.o_device_specification.CausesValidation = False
        Me.o_device_specification.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.o_device_specification.ColumnHeadersVisible = False
        Me.o_device_specification.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn1, Me.DataGridViewTextBoxColumn2, Me.DataGridViewTextBoxColumn3, Me.DataGridViewTextBoxColumn4, Me.DataGridViewTextBoxColumn5, Me.DataGridViewTextBoxColumn6, Me.DataGridViewTextBoxColumn7, Me.DataGridViewTextBoxColumn8, Me.DataGridViewTextBoxColumn9, Me.DataGridViewTextBoxColumn10, Me.DataGridViewTextBoxColumn11, Me.DataGridViewTextBoxColumn12, Me.DataGridViewTextBoxColumn13, Me.DataGridViewTextBoxColumn14, Me.DataGridViewTextBoxColumn15, Me.DataGridViewTextBoxColumn16, Me.DataGridViewTextBoxColumn17, Me.DataGridViewTextBoxColumn18, Me.DataGridViewTextBoxColumn19, Me.DataGridViewTextBoxColumn20, Me.DataGridViewTextBoxColumn21, Me.DataGridViewTextBoxColumn22, Me.DataGridViewTextBoxColumn23, Me.DataGridViewTextBoxColumn24, Me.DataGridViewTextBoxColumn25, Me.DataGridViewTextBoxColumn26, Me.DataGridViewTextBoxColumn27, Me.DataGridViewTextBoxColumn28, Me.DataGridViewTextBoxColumn29, Me.DataGridViewTextBoxColumn30, Me.DataGridViewTextBoxColumn31, Me.DataGridViewTextBoxColumn32, Me.DataGridViewTextBoxColumn33, Me.DataGridViewTextBoxColumn34, Me.Column1, Me.Column48, Me.Column120})
        Me.o_device_specification.EnableHeadersVisualStyles = False
        Me.o_device_specification.Location = New System.Drawing.Point(564, 11)
        Me.o_device_specification.MultiSelect = False
        Me.o_device_specification.Name = StringDecoder.DecodeString(19772)
        Me.o_device_specification.RowHeadersVisible = False
        Me.o_device_specification.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.o_device_specification.Size = New System.Drawing.Size(118, 118)
        Me.o_device_specification.TabIndex = 1159
        Me.o_device_specification.Visible = False
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.HeaderText = StringDecoder.DecodeString(19817)
        Me.DataGridViewTextBoxColumn1.Name = StringDecoder.DecodeString(19834)
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.HeaderText = StringDecoder.DecodeString(12211)
        Me.DataGridViewTextBoxColumn2.Name = StringDecoder.DecodeString(19887)
        Me.DataGridViewTextBoxColumn2.Width = 30
        '
        'DataGridViewTextBoxColumn3
        '
        Me.DataGridViewTextBoxColumn3.HeaderText = StringDecoder.DecodeString(19940)
        Me.DataGridViewTextBoxColumn3.Name = StringDecoder.DecodeString(19957)
        '
        'DataGridViewTextBoxColumn4
        '
        Me.DataGridViewTextBoxColumn4.HeaderText = StringDecoder.DecodeString(20010)
        Me.DataGridViewTextBoxColumn4.Name = StringDecoder.DecodeString(20043)
        '
        'DataGridViewTextBoxColumn5
        '
        Me.DataGridViewTextBoxColumn5.HeaderText = StringDecoder.DecodeString(20096)
        Me.DataGridViewTextBoxColumn5.Name = StringDecoder.DecodeString(20123)
        '
        'DataGridViewTextBoxColumn6
        '
        Me.DataGridViewTextBoxColumn6.HeaderText = StringDecoder.DecodeString(20176)
        Me.DataGridViewTextBoxColumn6.Name = StringDecoder.DecodeString(20203)
        '
        'DataGridViewTextBoxColumn7
        '
        Me.DataGridViewTextBoxColumn7.HeaderText = StringDecoder.DecodeString(20256)
        Me.DataGridViewTextBoxColumn7.Name = StringDecoder.DecodeString(20281)
        '
        'DataGridViewTextBoxColumn8
        '
        Me.DataGridViewTextBoxColumn8.HeaderText = StringDecoder.DecodeString(20334)
        Me.DataGridViewTextBoxColumn8.Name = StringDecoder.DecodeString(20365)
        '
        'DataGridViewTextBoxColumn9
        '
        Me.DataGridViewTextBoxColumn9.HeaderText = StringDecoder.DecodeString(20418)
        Me.DataGridViewTextBoxColumn9.Name = StringDecoder.DecodeString(20447)
        '
        'DataGridViewTextBoxColumn10
        '
        Me.DataGridViewTextBoxColumn10.HeaderText = StringDecoder.DecodeString(20500)
        Me.DataGridViewTextBoxColumn10.Name = StringDecoder.DecodeString(20531)
        '
        'DataGridViewTextBoxColumn11
        '
        Me.DataGridViewTextBoxColumn11.HeaderText = StringDecoder.DecodeString(20586)
        Me.DataGridViewTextBoxColumn11.Name = StringDecoder.DecodeString(20615)
        '
        'DataGridViewTextBoxColumn12
        '
        Me.DataGridViewTextBoxColumn12.HeaderText = StringDecoder.DecodeString(20670)
        Me.DataGridViewTextBoxColumn12.Name = StringDecoder.DecodeString(20703)
        '
        'DataGridViewTextBoxColumn13
        '
        Me.DataGridViewTextBoxColumn13.HeaderText = StringDecoder.DecodeString(20758)
        Me.DataGridViewTextBoxColumn13.Name = StringDecoder.DecodeString(20787)
        '
        'DataGridViewTextBoxColumn14
        '
        Me.DataGridViewTextBoxColumn14.HeaderText = StringDecoder.DecodeString(20010)
        Me.DataGridViewTextBoxColumn14.Name = StringDecoder.DecodeString(20842)
        '
        'DataGridViewTextBoxColumn15
        '
        Me.DataGridViewTextBoxColumn15.HeaderText = StringDecoder.DecodeString(20897)
        Me.DataGridViewTextBoxColumn15.Name = StringDecoder.DecodeString(20930)
        '
        'DataGridViewTextBoxColumn16
        '
        Me.DataGridViewTextBoxColumn16.HeaderText = StringDecoder.DecodeString(20985)
        Me.DataGridViewTextBoxColumn16.Name = StringDecoder.DecodeString(21022)
        '
        'DataGridViewTextBoxColumn17
        '
        Me.DataGridViewTextBoxColumn17.HeaderText = StringDecoder.DecodeString(21077)
        Me.DataGridViewTextBoxColumn17.Name = StringDecoder.DecodeString(21102)
        '
        'DataGridViewTextBoxColumn18
        '
        Me.DataGridViewTextBoxColumn18.HeaderText = StringDecoder.DecodeString(21157)
        Me.DataGridViewTextBoxColumn18.Name = StringDecoder.DecodeString(21180)
        '
        'DataGridViewTextBoxColumn19
        '
        Me.DataGridViewTextBoxColumn19.HeaderText = StringDecoder.DecodeString(21235)
        Me.DataGridViewTextBoxColumn19.Name = StringDecoder.DecodeString(21260)
        '
        'DataGridViewTextBoxColumn20
        '
        Me.DataGridViewTextBoxColumn20.HeaderText = StringDecoder.DecodeString(21315)
        Me.DataGridViewTextBoxColumn20.Name = StringDecoder.DecodeString(21338)
        '
        'DataGridViewTextBoxColumn21
        '
        Me.DataGridViewTextBoxColumn21.HeaderText = StringDecoder.DecodeString(21393)
        Me.DataGridViewTextBoxColumn21.Name = StringDecoder.DecodeString(21418)
        '
        'DataGridViewTextBoxColumn22
        '
        Me.DataGridViewTextBoxColumn22.HeaderText = StringDecoder.DecodeString(21473)
        Me.DataGridViewTextBoxColumn22.Name = StringDecoder.DecodeString(21496)
        '
        'DataGridViewTextBoxColumn23
        '
        Me.DataGridViewTextBoxColumn23.HeaderText = StringDecoder.DecodeString(21551)
        Me.DataGridViewTextBoxColumn23.Name = StringDecoder.DecodeString(21576)
        '
        'DataGridViewTextBoxColumn24
        '
        Me.DataGridViewTextBoxColumn24.HeaderText = StringDecoder.DecodeString(21631)
        Me.DataGridViewTextBoxColumn24.Name = StringDecoder.DecodeString(21654)
        '
        'DataGridViewTextBoxColumn25
        '
        Me.DataGridViewTextBoxColumn25.HeaderText = StringDecoder.DecodeString(21709)
        Me.DataGridViewTextBoxColumn25.Name = StringDecoder.DecodeString(21734)
        '
        'DataGridViewTextBoxColumn26
        '
        Me.DataGridViewTextBoxColumn26.HeaderText = StringDecoder.DecodeString(21789)
        Me.DataGridViewTextBoxColumn26.Name = StringDecoder.DecodeString(21812)
        '
        'DataGridViewTextBoxColumn27
        '
        Me.DataGridViewTextBoxColumn27.HeaderText = StringDecoder.DecodeString(21867)
        Me.DataGridViewTextBoxColumn27.Name = StringDecoder.DecodeString(21892)
        '
        'DataGridViewTextBoxColumn28
        '
        Me.DataGridViewTextBoxColumn28.HeaderText = StringDecoder.DecodeString(21947)
        Me.DataGridViewTextBoxColumn28.Name = StringDecoder.DecodeString(21970)
        '
        'DataGridViewTextBoxColumn29
        '
        Me.DataGridViewTextBoxColumn29.HeaderText = StringDecoder.DecodeString(22025)
        Me.DataGridViewTextBoxColumn29.Name = StringDecoder.DecodeString(22050)
        '
        'DataGridViewTextBoxColumn30
        '
        Me.DataGridViewTextBoxColumn30.HeaderText = StringDecoder.DecodeString(11995)
        Me.DataGridViewTextBoxColumn30.Name = StringDecoder.DecodeString(22105)
        '
        'DataGridViewTextBoxColumn31
        '
        Me.DataGridViewTextBoxColumn31.HeaderText = StringDecoder.DecodeString(17008)
        Me.DataGridViewTextBoxColumn31.Name = StringDecoder.DecodeString(22160)
        '
        'DataGridViewTextBoxColumn32
        '
        Me.DataGridViewTextBoxColumn32.HeaderText = StringDecoder.DecodeString(22215)
        Me.DataGridViewTextBoxColumn32.Name = StringDecoder.DecodeString(22252)
        '
        'DataGridViewTextBoxColumn33
        '
        Me.DataGridViewTextBoxColumn33.HeaderText = StringDecoder.DecodeString(22307)
        Me.DataGridViewTextBoxColumn33.Name = StringDecoder.DecodeString(22332)
        '
        'DataGridViewTextBoxColumn34
        '
        Me.DataGridViewTextBoxColumn34.HeaderText = StringDecoder.DecodeString(12668)
        Me.DataGridViewTextBoxColumn34.Name = StringDecoder.DecodeString(22387)
        '
        'Column1
        '
        Me.Column1.HeaderText = StringDecoder.DecodeString(22442)
        Me.Column1.Name = StringDecoder.DecodeString(22465)
        '
        'Column48
        '
        Me.Column48.HeaderText = StringDecoder.DecodeString(22480)
        Me.Column48.Name = StringDecoder.DecodeString(22503)
        '
        'Column120
        '
        Me.Column120.HeaderText = StringDecoder.DecodeString(22520)
        Me.Column120.Name = StringDecoder.DecodeString(22549)
        '
        'o_template
        '
        Me.o_template.AllowUserToResizeColumns = False
        Me.o_template.AllowUserToResizeRows = False
        Me.o_template.CausesValidation = False
        Me.o_template.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.o_template.ColumnHeadersVisible = False
        Me.o_template.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column5, Me.Column6, Me.Column7, Me.Column8, Me.Column9, Me.Column10, Me.Column11, Me.Column58, Me.Column46, Me.Column47, Me.Column117})
        Me.o_template.EnableHeadersVisualStyles = False
        Me.o_template.Location = New System.Drawing.Point(960, 11)
        Me.o_template.Margin = New System.Windows.Forms.Padding(2)
        Me.o_template.MultiSelect = False
        Me.o_template.Name = StringDecoder.DecodeString(22568)
        Me.o_template.RowHeadersVisible = False
        Me.o_template.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.o_template.Size = New System.Drawing.Size(101, 119)
        Me.o_template.TabIndex = 1172
        Me.o_template.Visible = False
        '
        'Column5
        '
        Me.Column5.HeaderText = StringDecoder.DecodeString(11995)
        Me.Column5.Name = StringDecoder.DecodeString(22589)
        '
        'Column6
        '
        Me.Column6.HeaderText = StringDecoder.DecodeString(22604)
        Me.Column6.Name = StringDecoder.DecodeString(22627)
        '
        'Column7
        '
        Me.Column7.HeaderText = StringDecoder.DecodeString(13113)
        Me.Column7.Name = StringDecoder.DecodeString(22642)
        '
        'Column8
        '
        Me.Column8.HeaderText = StringDecoder.DecodeString(22657)
        Me.Column8.Name = StringDecoder.DecodeString(22664)
        '
        'Column9
        '
        Me.Column9.HeaderText = StringDecoder.DecodeString(22679)
        Me.Column9.Name = StringDecoder.DecodeString(22712)
        '
        'Column10
        '
        Me.Column10.HeaderText = StringDecoder.DecodeString(22727)
        Me.Column10.Name = StringDecoder.DecodeString(22762)
        '
        'Column11
        '
        Me.Column11.HeaderText = StringDecoder.DecodeString(22779)
        Me.Column11.Name = StringDecoder.DecodeString(22808)
        '
        'Column58
        '
        Me.Column58.HeaderText = StringDecoder.DecodeString(22825)
        Me.Column58.Name = StringDecoder.DecodeString(22852)
        '
        'Column46
        '
        Me.Column46.HeaderText = StringDecoder.DecodeString(22869)
        Me.Column46.Name = StringDecoder.DecodeString(22898)
        '
        'Column47
        '
        Me.Column47.HeaderText = StringDecoder.DecodeString(22915)
        Me.Column47.Name = StringDecoder.DecodeString(22934)
        '
        'Column117
        '
        Me.Column117.HeaderText = StringDecoder.DecodeString(18143)
        Me.Column117.Name = StringDecoder.DecodeString(22951)
        '
        'o_finger
        '
        Me.o_finger.AllowUserToResizeColumns = False
        Me.o_finger.AllowUserToResizeRows = False
        Me.o_finger.CausesValidation = False
        Me.o_finger.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.o_finger.ColumnHeadersVisible = False
        Me.o_finger.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn58, Me.DataGridViewTextBoxColumn59, Me.DataGridViewTextBoxColumn60, Me.DataGridViewTextBoxColumn61, Me.DataGridViewTextBoxColumn62, Me.DataGridViewTextBoxColumn63, Me.DataGridViewTextBoxColumn64, Me.DataGridViewTextBoxColumn65, Me.DataGridViewTextBoxColumn66, Me.DataGridViewTextBoxColumn67, Me.DataGridViewTextBoxColumn68, Me.DataGridViewTextBoxColumn69, Me.DataGridViewTextBoxColumn70, Me.DataGridViewTextBoxColumn71, Me.DataGridViewTextBoxColumn72, Me.DataGridViewTextBoxColumn73, Me.DataGridViewTextBoxColumn74, Me.DataGridViewTextBoxColumn75, Me.DataGridViewTextBoxColumn76, Me.DataGridViewTextBoxColumn77, Me.DataGridViewTextBoxColumn78, Me.Column225, Me.Column226, Me.Column227, Me.Column228, Me.Column229, Me.Column230, Me.Column231, Me.Column232, Me.Column233, Me.Column234, Me.Column235, Me.Column236, Me.Column237, Me.Column238, Me.Column239, Me.Column240, Me.Column241, Me.Column242, Me.Column243, Me.Column244, Me.Column245})
        Me.o_finger.EnableHeadersVisualStyles = False
        Me.o_finger.Location = New System.Drawing.Point(658, 243)
        Me.o_finger.MultiSelect = False
        Me.o_finger.Name = StringDecoder.DecodeString(22970)
        Me.o_finger.RowHeadersVisible = False
        Me.o_finger.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.o_finger.Size = New System.Drawing.Size(126, 119)
        Me.o_finger.TabIndex = 1173
        Me.o_finger.Visible = False
        '
        'DataGridViewTextBoxColumn58
        '
        Me.DataGridViewTextBoxColumn58.HeaderText = StringDecoder.DecodeString(22987)
        Me.DataGridViewTextBoxColumn58.Name = StringDecoder.DecodeString(23018)
        Me.DataGridViewTextBoxColumn58.Width = 50
        '
        'DataGridViewTextBoxColumn59
        '
        Me.DataGridViewTextBoxColumn59.HeaderText = StringDecoder.DecodeString(23073)
        Me.DataGridViewTextBoxColumn59.Name = StringDecoder.DecodeString(23104)
        Me.DataGridViewTextBoxColumn59.Width = 50
        '
        'DataGridViewTextBoxColumn60
        '
        Me.DataGridViewTextBoxColumn60.HeaderText = StringDecoder.DecodeString(23159)
        Me.DataGridViewTextBoxColumn60.Name = StringDecoder.DecodeString(23188)
        Me.DataGridViewTextBoxColumn60.Width = 50
        '
        'DataGridViewTextBoxColumn61
        '
        Me.DataGridViewTextBoxColumn61.HeaderText = StringDecoder.DecodeString(23243)
        Me.DataGridViewTextBoxColumn61.Name = StringDecoder.DecodeString(23270)
        Me.DataGridViewTextBoxColumn61.Width = 50
        '
        'DataGridViewTextBoxColumn62
        '
        Me.DataGridViewTextBoxColumn62.HeaderText = StringDecoder.DecodeString(23325)
        Me.DataGridViewTextBoxColumn62.Name = StringDecoder.DecodeString(23360)
        Me.DataGridViewTextBoxColumn62.Width = 50
        '
        'DataGridViewTextBoxColumn63
        '
        Me.DataGridViewTextBoxColumn63.HeaderText = StringDecoder.DecodeString(23415)
        Me.DataGridViewTextBoxColumn63.Name = StringDecoder.DecodeString(23438)
        Me.DataGridViewTextBoxColumn63.Width = 50
        '
        'DataGridViewTextBoxColumn64
        '
        Me.DataGridViewTextBoxColumn64.HeaderText = StringDecoder.DecodeString(23415)
        Me.DataGridViewTextBoxColumn64.Name = StringDecoder.DecodeString(23493)
        '
        'DataGridViewTextBoxColumn65
        '
        Me.DataGridViewTextBoxColumn65.HeaderText = StringDecoder.DecodeString(23415)
        Me.DataGridViewTextBoxColumn65.Name = StringDecoder.DecodeString(23548)
        Me.DataGridViewTextBoxColumn65.Width = 50
        '
        'DataGridViewTextBoxColumn66
        '
        Me.DataGridViewTextBoxColumn66.HeaderText = StringDecoder.DecodeString(23415)
        Me.DataGridViewTextBoxColumn66.Name = StringDecoder.DecodeString(23603)
        '
        'DataGridViewTextBoxColumn67
        '
        Me.DataGridViewTextBoxColumn67.HeaderText = StringDecoder.DecodeString(23415)
        Me.DataGridViewTextBoxColumn67.Name = StringDecoder.DecodeString(23658)
        Me.DataGridViewTextBoxColumn67.Width = 25
        '
        'DataGridViewTextBoxColumn68
        '
        Me.DataGridViewTextBoxColumn68.HeaderText = StringDecoder.DecodeString(23415)
        Me.DataGridViewTextBoxColumn68.Name = StringDecoder.DecodeString(23713)
        Me.DataGridViewTextBoxColumn68.Width = 30
        '
        'DataGridViewTextBoxColumn69
        '
        Me.DataGridViewTextBoxColumn69.HeaderText = StringDecoder.DecodeString(23768)
        Me.DataGridViewTextBoxColumn69.Name = StringDecoder.DecodeString(23799)
        Me.DataGridViewTextBoxColumn69.Width = 30
        '
        'DataGridViewTextBoxColumn70
        '
        Me.DataGridViewTextBoxColumn70.HeaderText = StringDecoder.DecodeString(23854)
        Me.DataGridViewTextBoxColumn70.Name = StringDecoder.DecodeString(23883)
        Me.DataGridViewTextBoxColumn70.Width = 50
        '
        'DataGridViewTextBoxColumn71
        '
        Me.DataGridViewTextBoxColumn71.HeaderText = StringDecoder.DecodeString(23938)
        Me.DataGridViewTextBoxColumn71.Name = StringDecoder.DecodeString(23989)
        '
        'DataGridViewTextBoxColumn72
        '
        Me.DataGridViewTextBoxColumn72.HeaderText = StringDecoder.DecodeString(24044)
        Me.DataGridViewTextBoxColumn72.Name = StringDecoder.DecodeString(24091)
        Me.DataGridViewTextBoxColumn72.Width = 50
        '
        'DataGridViewTextBoxColumn73
        '
        Me.DataGridViewTextBoxColumn73.HeaderText = StringDecoder.DecodeString(24146)
        Me.DataGridViewTextBoxColumn73.Name = StringDecoder.DecodeString(24197)
        Me.DataGridViewTextBoxColumn73.Width = 50
        '
        'DataGridViewTextBoxColumn74
        '
        Me.DataGridViewTextBoxColumn74.HeaderText = StringDecoder.DecodeString(24252)
        Me.DataGridViewTextBoxColumn74.Name = StringDecoder.DecodeString(24301)
        Me.DataGridViewTextBoxColumn74.Width = 40
        '
        'DataGridViewTextBoxColumn75
        '
        Me.DataGridViewTextBoxColumn75.HeaderText = StringDecoder.DecodeString(24356)
        Me.DataGridViewTextBoxColumn75.Name = StringDecoder.DecodeString(24409)
        Me.DataGridViewTextBoxColumn75.Width = 40
        '
        'DataGridViewTextBoxColumn76
        '
        Me.DataGridViewTextBoxColumn76.HeaderText = StringDecoder.DecodeString(24464)
        Me.DataGridViewTextBoxColumn76.Name = StringDecoder.DecodeString(24509)
        Me.DataGridViewTextBoxColumn76.Width = 25
        '
        'DataGridViewTextBoxColumn77
        '
        Me.DataGridViewTextBoxColumn77.HeaderText = StringDecoder.DecodeString(23415)
        Me.DataGridViewTextBoxColumn77.Name = StringDecoder.DecodeString(24564)
        '
        'DataGridViewTextBoxColumn78
        '
        Me.DataGridViewTextBoxColumn78.HeaderText = StringDecoder.DecodeString(23415)
        Me.DataGridViewTextBoxColumn78.Name = StringDecoder.DecodeString(24619)
        '
        'Column225
        '
        Me.Column225.HeaderText = StringDecoder.DecodeString(23415)
        Me.Column225.Name = StringDecoder.DecodeString(24674)
        '
        'Column226
        '
        Me.Column226.HeaderText = StringDecoder.DecodeString(23415)
        Me.Column226.Name = StringDecoder.DecodeString(24693)
        '
        'Column227
        '
        Me.Column227.HeaderText = StringDecoder.DecodeString(23415)
        Me.Column227.Name = StringDecoder.DecodeString(24712)
        '
        'Column228
        '
        Me.Column228.HeaderText = StringDecoder.DecodeString(23415)
        Me.Column228.Name = StringDecoder.DecodeString(24731)
        '
        'Column229
        '
        Me.Column229.HeaderText = StringDecoder.DecodeString(23415)
        Me.Column229.Name = StringDecoder.DecodeString(24750)
        '
        'Column230
        '
        Me.Column230.HeaderText = StringDecoder.DecodeString(23415)
        Me.Column230.Name = StringDecoder.DecodeString(24769)
        '
        'Column231
        '
        Me.Column231.HeaderText = StringDecoder.DecodeString(23415)
        Me.Column231.Name = StringDecoder.DecodeString(24788)
        '
        'Column232
        '
        Me.Column232.HeaderText = StringDecoder.DecodeString(23415)
        Me.Column232.Name = StringDecoder.DecodeString(24807)
        '
        'Column233
        '
        Me.Column233.HeaderText = StringDecoder.DecodeString(23415)
        Me.Column233.Name = StringDecoder.DecodeString(24826)
        '
        'Column234
        '
        Me.Column234.HeaderText = StringDecoder.DecodeString(23415)
        Me.Column234.Name = StringDecoder.DecodeString(24845)
        '
        'Column235
        '
        Me.Column235.HeaderText = StringDecoder.DecodeString(23415)
        Me.Column235.Name = StringDecoder.DecodeString(24864)
        '
        'Column236
        '
        Me.Column236.HeaderText = StringDecoder.DecodeString(24883)
        Me.Column236.Name = StringDecoder.DecodeString(24910)
        '
        'Column237
        '
        Me.Column237.HeaderText = StringDecoder.DecodeString(24929)
        Me.Column237.Name = StringDecoder.DecodeString(24944)
        '
        'Column238
        '
        Me.Column238.HeaderText = StringDecoder.DecodeString(24963)
        Me.Column238.Name = StringDecoder.DecodeString(24982)
        '
        'Column239
        '
        Me.Column239.HeaderText = StringDecoder.DecodeString(25001)
        Me.Column239.Name = StringDecoder.DecodeString(25026)
        '
        'Column240
        '
        Me.Column240.HeaderText = StringDecoder.DecodeString(25045)
        Me.Column240.Name = StringDecoder.DecodeString(25074)
        '
        'Column241
        '
        Me.Column241.HeaderText = StringDecoder.DecodeString(23415)
        Me.Column241.Name = StringDecoder.DecodeString(25093)
        '
        'Column242
        '
        Me.Column242.HeaderText = StringDecoder.DecodeString(23415)
        Me.Column242.Name = StringDecoder.DecodeString(25112)
        '
        'Column243
        '
        Me.Column243.HeaderText = StringDecoder.DecodeString(23415)
        Me.Column243.Name = StringDecoder.DecodeString(25131)
        '
        'Column244
        '
        Me.Column244.HeaderText = StringDecoder.DecodeString(23415)
        Me.Column244.Name = StringDecoder.DecodeString(25150)
        '
        'Column245
        '
        Me.Column245.HeaderText = StringDecoder.DecodeString(23415)
        Me.Column245.Name = StringDecoder.DecodeString(25169)
        '
        'o_user_config
        '
        Me.o_user_config.AllowUserToResizeColumns = False
        Me.o_user_config.AllowUserToResizeRows = False
        Me.o_user_config.CausesValidation = False
        Me.o_user_config.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.o_user_config.ColumnHeadersVisible = False
        Me.o_user_config.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column124, Me.Column125, Me.Column126, Me.Column127, Me.Column128, Me.Column129, Me.Column130, Me.Column131, Me.Column132, Me.Column133, Me.Column134, Me.Column135, Me.Column136, Me.Column137, Me.Column138, Me.Column139, Me.Column140, Me.Column141, Me.Column142, Me.Column143, Me.Column144, Me.Column145, Me.Column146, Me.Column147, Me.Column148, Me.Column149, Me.Column150, Me.Column151, Me.Column152, Me.Column153, Me.Column154, Me.Column155, Me.Column156, Me.Column157, Me.Column158, Me.Column159, Me.Column160, Me.Column161, Me.Column162, Me.Column172, Me.Column163, Me.Column164, Me.Column167})
        Me.o_user_config.EnableHeadersVisualStyles = False
        Me.o_user_config.Location = New System.Drawing.Point(11, 12)
        Me.o_user_config.Margin = New System.Windows.Forms.Padding(2)
        Me.o_user_config.MultiSelect = False
        Me.o_user_config.Name = StringDecoder.DecodeString(25188)
        Me.o_user_config.RowHeadersVisible = False
        Me.o_user_config.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.o_user_config.Size = New System.Drawing.Size(106, 119)
        Me.o_user_config.TabIndex = 1174
        Me.o_user_config.Visible = False
        '
        'Column124
        '
        Me.Column124.HeaderText = StringDecoder.DecodeString(25215)
        Me.Column124.Name = StringDecoder.DecodeString(25258)
        '
        'Column125
        '
        Me.Column125.HeaderText = StringDecoder.DecodeString(25277)
        Me.Column125.Name = StringDecoder.DecodeString(25298)
        '
        'Column126
        '
        Me.Column126.HeaderText = StringDecoder.DecodeString(25317)
        Me.Column126.Name = StringDecoder.DecodeString(25340)
        '
        'Column127
        '
        Me.Column127.HeaderText = StringDecoder.DecodeString(25359)
        Me.Column127.Name = StringDecoder.DecodeString(25378)
        '
        'Column128
        '
        Me.Column128.HeaderText = StringDecoder.DecodeString(25397)
        Me.Column128.Name = StringDecoder.DecodeString(25436)
        '
        'Column129
        '
        Me.Column129.HeaderText = StringDecoder.DecodeString(25455)
        Me.Column129.Name = StringDecoder.DecodeString(25508)
        '
        'Column130
        '
        Me.Column130.HeaderText = StringDecoder.DecodeString(25527)
        Me.Column130.Name = StringDecoder.DecodeString(25576)
        '
        'Column131
        '
        Me.Column131.HeaderText = StringDecoder.DecodeString(25595)
        Me.Column131.Name = StringDecoder.DecodeString(25634)
        '
        'Column132
        '
        Me.Column132.HeaderText = StringDecoder.DecodeString(23415)
        Me.Column132.Name = StringDecoder.DecodeString(25653)
        '
        'Column133
        '
        Me.Column133.HeaderText = StringDecoder.DecodeString(23415)
        Me.Column133.Name = StringDecoder.DecodeString(25672)
        '
        'Column134
        '
        Me.Column134.HeaderText = StringDecoder.DecodeString(23415)
        Me.Column134.Name = StringDecoder.DecodeString(25691)
        '
        'Column135
        '
        Me.Column135.HeaderText = StringDecoder.DecodeString(25710)
        Me.Column135.Name = StringDecoder.DecodeString(25737)
        '
        'Column136
        '
        Me.Column136.HeaderText = StringDecoder.DecodeString(23415)
        Me.Column136.Name = StringDecoder.DecodeString(25756)
        '
        'Column137
        '
        Me.Column137.HeaderText = StringDecoder.DecodeString(23415)
        Me.Column137.Name = StringDecoder.DecodeString(25775)
        '
        'Column138
        '
        Me.Column138.HeaderText = StringDecoder.DecodeString(25794)
        Me.Column138.Name = StringDecoder.DecodeString(25821)
        '
        'Column139
        '
        Me.Column139.HeaderText = StringDecoder.DecodeString(25840)
        Me.Column139.Name = StringDecoder.DecodeString(25883)
        '
        'Column140
        '
        Me.Column140.HeaderText = StringDecoder.DecodeString(25902)
        Me.Column140.Name = StringDecoder.DecodeString(25929)
        '
        'Column141
        '
        Me.Column141.HeaderText = StringDecoder.DecodeString(25948)
        Me.Column141.Name = StringDecoder.DecodeString(25995)
        '
        'Column142
        '
        Me.Column142.HeaderText = StringDecoder.DecodeString(26014)
        Me.Column142.Name = StringDecoder.DecodeString(26055)
        '
        'Column143
        '
        Me.Column143.HeaderText = StringDecoder.DecodeString(26074)
        Me.Column143.Name = StringDecoder.DecodeString(26135)
        '
        'Column144
        '
        Me.Column144.HeaderText = StringDecoder.DecodeString(26154)
        Me.Column144.Name = StringDecoder.DecodeString(26187)
        '
        'Column145
        '
        Me.Column145.HeaderText = StringDecoder.DecodeString(26206)
        Me.Column145.Name = StringDecoder.DecodeString(26255)
        '
        'Column146
        '
        Me.Column146.HeaderText = StringDecoder.DecodeString(26274)
        Me.Column146.Name = StringDecoder.DecodeString(26311)
        '
        'Column147
        '
        Me.Column147.HeaderText = StringDecoder.DecodeString(26330)
        Me.Column147.Name = StringDecoder.DecodeString(26371)
        '
        'Column148
        '
        Me.Column148.HeaderText = StringDecoder.DecodeString(23415)
        Me.Column148.Name = StringDecoder.DecodeString(26390)
        '
        'Column149
        '
        Me.Column149.HeaderText = StringDecoder.DecodeString(26409)
        Me.Column149.Name = StringDecoder.DecodeString(26460)
        '
        'Column150
        '
        Me.Column150.HeaderText = StringDecoder.DecodeString(23415)
        Me.Column150.Name = StringDecoder.DecodeString(26479)
        '
        'Column151
        '
        Me.Column151.HeaderText = StringDecoder.DecodeString(26498)
        Me.Column151.Name = StringDecoder.DecodeString(26531)
        '
        'Column152
        '
        Me.Column152.HeaderText = StringDecoder.DecodeString(26550)
        Me.Column152.Name = StringDecoder.DecodeString(26581)
        '
        'Column153
        '
        Me.Column153.HeaderText = StringDecoder.DecodeString(26600)
        Me.Column153.Name = StringDecoder.DecodeString(26653)
        '
        'Column154
        '
        Me.Column154.HeaderText = StringDecoder.DecodeString(26672)
        Me.Column154.Name = StringDecoder.DecodeString(26711)
        '
        'Column155
        '
        Me.Column155.HeaderText = StringDecoder.DecodeString(26730)
        Me.Column155.Name = StringDecoder.DecodeString(26777)
        '
        'Column156
        '
        Me.Column156.HeaderText = StringDecoder.DecodeString(26796)
        Me.Column156.Name = StringDecoder.DecodeString(26849)
        '
        'Column157
        '
        Me.Column157.HeaderText = StringDecoder.DecodeString(26868)
        Me.Column157.Name = StringDecoder.DecodeString(26923)
        '
        'Column158
        '
        Me.Column158.HeaderText = StringDecoder.DecodeString(26942)
        Me.Column158.Name = StringDecoder.DecodeString(26991)
        '
        'Column159
        '
        Me.Column159.HeaderText = StringDecoder.DecodeString(27010)
        Me.Column159.Name = StringDecoder.DecodeString(27073)
        '
        'Column160
        '
        Me.Column160.HeaderText = StringDecoder.DecodeString(27092)
        Me.Column160.Name = StringDecoder.DecodeString(27155)
        '
        'Column161
        '
        Me.Column161.HeaderText = StringDecoder.DecodeString(27174)
        Me.Column161.Name = StringDecoder.DecodeString(27221)
        '
        'Column162
        '
        Me.Column162.HeaderText = StringDecoder.DecodeString(27240)
        Me.Column162.Name = StringDecoder.DecodeString(27271)
        '
        'Column172
        '
        Me.Column172.HeaderText = StringDecoder.DecodeString(27290)
        Me.Column172.Name = StringDecoder.DecodeString(27329)
        '
        'Column163
        '
        Me.Column163.HeaderText = StringDecoder.DecodeString(27348)
        Me.Column163.Name = StringDecoder.DecodeString(27389)
        '
        'Column164
        '
        Me.Column164.HeaderText = StringDecoder.DecodeString(27408)
        Me.Column164.Name = StringDecoder.DecodeString(27451)
        '
        'Column167
        '
        Me.Column167.HeaderText = StringDecoder.DecodeString(27470)
        Me.Column167.Name = StringDecoder.DecodeString(27499)
        '
        'event_save_list
        '
        Me.event_save_list.FormattingEnabled = True
        Me.event_save_list.Location = New System.Drawing.Point(1310, 498)
        Me.event_save_list.Name = StringDecoder.DecodeString(27518)
        Me.event_save_list.Size = New System.Drawing.Size(120, 95)
        Me.event_save_list.TabIndex = 1243
        '
        'o_ftp_accounts
        '
        Me.o_ftp_accounts.AllowUserToResizeColumns = False
        Me.o_ftp_accounts.AllowUserToResizeRows = False
        Me.o_ftp_accounts.CausesValidation = False
        Me.o_ftp_accounts.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.o_ftp_accounts.ColumnHeadersVisible = False
        Me.o_ftp_accounts.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column176, Me.DataGridViewTextBoxColumn79, Me.Column177, Me.DataGridViewTextBoxColumn80, Me.DataGridViewTextBoxColumn81, Me.Column170, Me.Column173, Me.Column174, Me.Column171, Me.Column188, Me.Column194, Me.Column195, Me.Column199})
        Me.o_ftp_accounts.EnableHeadersVisualStyles = False
        Me.o_ftp_accounts.Location = New System.Drawing.Point(1216, 243)
        Me.o_ftp_accounts.Margin = New System.Windows.Forms.Padding(2)
        Me.o_ftp_accounts.MultiSelect = False
        Me.o_ftp_accounts.Name = StringDecoder.DecodeString(27549)
        Me.o_ftp_accounts.RowHeadersVisible = False
        Me.o_ftp_accounts.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.o_ftp_accounts.Size = New System.Drawing.Size(108, 124)
        Me.o_ftp_accounts.TabIndex = 1244
        Me.o_ftp_accounts.Visible = False
        '
        'Column176
        '
        Me.Column176.HeaderText = StringDecoder.DecodeString(25277)
        Me.Column176.Name = StringDecoder.DecodeString(27578)
        '
        'DataGridViewTextBoxColumn79
        '
        Me.DataGridViewTextBoxColumn79.HeaderText = StringDecoder.DecodeString(27597)
        Me.DataGridViewTextBoxColumn79.Name = StringDecoder.DecodeString(27634)
        '
        'Column177
        '
        Me.Column177.HeaderText = StringDecoder.DecodeString(19817)
        Me.Column177.Name = StringDecoder.DecodeString(27689)
        '
        'DataGridViewTextBoxColumn80
        '
        Me.DataGridViewTextBoxColumn80.HeaderText = StringDecoder.DecodeString(27708)
        Me.DataGridViewTextBoxColumn80.Name = StringDecoder.DecodeString(27737)
        '
        'DataGridViewTextBoxColumn81
        '
        Me.DataGridViewTextBoxColumn81.HeaderText = StringDecoder.DecodeString(13864)
        Me.DataGridViewTextBoxColumn81.Name = StringDecoder.DecodeString(27792)
        '
        'Column170
        '
        Me.Column170.HeaderText = StringDecoder.DecodeString(13896)
        Me.Column170.Name = StringDecoder.DecodeString(27847)
        '
        'Column173
        '
        Me.Column173.HeaderText = StringDecoder.DecodeString(27866)
        Me.Column173.Name = StringDecoder.DecodeString(27875)
        '
        'Column174
        '
        Me.Column174.HeaderText = StringDecoder.DecodeString(27894)
        Me.Column174.Name = StringDecoder.DecodeString(27917)
        '
        'Column171
        '
        Me.Column171.HeaderText = StringDecoder.DecodeString(27936)
        Me.Column171.Name = StringDecoder.DecodeString(27951)
        '
        'Column188
        '
        Me.Column188.HeaderText = StringDecoder.DecodeString(27970)
        Me.Column188.Name = StringDecoder.DecodeString(27983)
        '
        'Column194
        '
        Me.Column194.HeaderText = StringDecoder.DecodeString(28002)
        Me.Column194.Name = StringDecoder.DecodeString(28023)
        '
        'Column195
        '
        Me.Column195.HeaderText = StringDecoder.DecodeString(28042)
        Me.Column195.Name = StringDecoder.DecodeString(28073)
        '
        'Column199
        '
        Me.Column199.HeaderText = StringDecoder.DecodeString(28092)
        Me.Column199.Name = StringDecoder.DecodeString(28119)
        '
        'o_device_data
        '
        Me.o_device_data.AllowUserToResizeColumns = False
        Me.o_device_data.AllowUserToResizeRows = False
        Me.o_device_data.CausesValidation = False
        Me.o_device_data.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.o_device_data.ColumnHeadersVisible = False
        Me.o_device_data.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn82, Me.Column175})
        Me.o_device_data.EnableHeadersVisualStyles = False
        Me.o_device_data.Location = New System.Drawing.Point(1269, 24)
        Me.o_device_data.Margin = New System.Windows.Forms.Padding(2)
        Me.o_device_data.MultiSelect = False
        Me.o_device_data.Name = StringDecoder.DecodeString(28138)
        Me.o_device_data.RowHeadersVisible = False
        Me.o_device_data.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.o_device_data.Size = New System.Drawing.Size(106, 119)
        Me.o_device_data.TabIndex = 1245
        Me.o_device_data.Visible = False
        '
        'DataGridViewTextBoxColumn82
        '
        Me.DataGridViewTextBoxColumn82.HeaderText = StringDecoder.DecodeString(28165)
        Me.DataGridViewTextBoxColumn82.Name = StringDecoder.DecodeString(28202)
        '
        'Column175
        '
        Me.Column175.HeaderText = StringDecoder.DecodeString(28257)
        Me.Column175.Name = StringDecoder.DecodeString(28294)
        '
        'o_customer_details
        '
        Me.o_customer_details.AllowUserToResizeColumns = False
        Me.o_customer_details.AllowUserToResizeRows = False
        Me.o_customer_details.CausesValidation = False
        Me.o_customer_details.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.o_customer_details.ColumnHeadersVisible = False
        Me.o_customer_details.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn83, Me.DataGridViewTextBoxColumn84, Me.DataGridViewTextBoxColumn86, Me.Column202, Me.DataGridViewTextBoxColumn87, Me.DataGridViewTextBoxColumn88, Me.DataGridViewTextBoxColumn89, Me.DataGridViewTextBoxColumn90, Me.DataGridViewTextBoxColumn91, Me.Column178, Me.Column179, Me.Column203, Me.Column180, Me.Column181, Me.Column182, Me.Column204, Me.Column205, Me.Column206, Me.Column207, Me.Column208, Me.Column209, Me.Column210, Me.Column211, Me.Column212, Me.Column213, Me.Column214, Me.Column215, Me.Column216, Me.Column217, Me.Column218, Me.Column219, Me.Column220, Me.Column221, Me.Column222, Me.Column223, Me.Column224, Me.Column183, Me.Column187, Me.Column246})
        Me.o_customer_details.EnableHeadersVisualStyles = False
        Me.o_customer_details.Location = New System.Drawing.Point(1104, 243)
        Me.o_customer_details.Margin = New System.Windows.Forms.Padding(2)
        Me.o_customer_details.MultiSelect = False
        Me.o_customer_details.Name = StringDecoder.DecodeString(28313)
        Me.o_customer_details.RowHeadersVisible = False
        Me.o_customer_details.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.o_customer_details.Size = New System.Drawing.Size(108, 124)
        Me.o_customer_details.TabIndex = 1246
        Me.o_customer_details.Visible = False
        '
        'DataGridViewTextBoxColumn83
        '
        Me.DataGridViewTextBoxColumn83.HeaderText = StringDecoder.DecodeString(25277)
        Me.DataGridViewTextBoxColumn83.Name = StringDecoder.DecodeString(28350)
        '
        'DataGridViewTextBoxColumn84
        '
        Me.DataGridViewTextBoxColumn84.HeaderText = StringDecoder.DecodeString(28405)
        Me.DataGridViewTextBoxColumn84.Name = StringDecoder.DecodeString(28444)
        '
        'DataGridViewTextBoxColumn86
        '
        Me.DataGridViewTextBoxColumn86.HeaderText = StringDecoder.DecodeString(28499)
        Me.DataGridViewTextBoxColumn86.Name = StringDecoder.DecodeString(28526)
        '
        'Column202
        '
        Me.Column202.HeaderText = StringDecoder.DecodeString(28581)
        Me.Column202.Name = StringDecoder.DecodeString(28620)
        '
        'DataGridViewTextBoxColumn87
        '
        Me.DataGridViewTextBoxColumn87.HeaderText = StringDecoder.DecodeString(13864)
        Me.DataGridViewTextBoxColumn87.Name = StringDecoder.DecodeString(28639)
        '
        'DataGridViewTextBoxColumn88
        '
        Me.DataGridViewTextBoxColumn88.HeaderText = StringDecoder.DecodeString(28694)
        Me.DataGridViewTextBoxColumn88.Name = StringDecoder.DecodeString(28715)
        '
        'DataGridViewTextBoxColumn89
        '
        Me.DataGridViewTextBoxColumn89.HeaderText = StringDecoder.DecodeString(28770)
        Me.DataGridViewTextBoxColumn89.Name = StringDecoder.DecodeString(28789)
        '
        'DataGridViewTextBoxColumn90
        '
        Me.DataGridViewTextBoxColumn90.HeaderText = StringDecoder.DecodeString(28844)
        Me.DataGridViewTextBoxColumn90.Name = StringDecoder.DecodeString(28865)
        '
        'DataGridViewTextBoxColumn91
        '
        Me.DataGridViewTextBoxColumn91.HeaderText = StringDecoder.DecodeString(13632)
        Me.DataGridViewTextBoxColumn91.Name = StringDecoder.DecodeString(28920)
        '
        'Column178
        '
        Me.Column178.HeaderText = StringDecoder.DecodeString(28975)
        Me.Column178.Name = StringDecoder.DecodeString(28994)
        '
        'Column179
        '
        Me.Column179.HeaderText = StringDecoder.DecodeString(29013)
        Me.Column179.Name = StringDecoder.DecodeString(29032)
        '
        'Column203
        '
        Me.Column203.HeaderText = StringDecoder.DecodeString(29051)
        Me.Column203.Name = StringDecoder.DecodeString(29070)
        '
        'Column180
        '
        Me.Column180.HeaderText = StringDecoder.DecodeString(29089)
        Me.Column180.Name = StringDecoder.DecodeString(29098)
        '
        'Column181
        '
        Me.Column181.HeaderText = StringDecoder.DecodeString(29117)
        Me.Column181.Name = StringDecoder.DecodeString(29128)
        '
        'Column182
        '
        Me.Column182.HeaderText = StringDecoder.DecodeString(29147)
        Me.Column182.Name = StringDecoder.DecodeString(29164)
        '
        'Column204
        '
        Me.Column204.HeaderText = StringDecoder.DecodeString(29183)
        Me.Column204.Name = StringDecoder.DecodeString(29234)
        '
        'Column205
        '
        Me.Column205.HeaderText = StringDecoder.DecodeString(29253)
        Me.Column205.Name = StringDecoder.DecodeString(29302)
        '
        'Column206
        '
        Me.Column206.HeaderText = StringDecoder.DecodeString(29321)
        Me.Column206.Name = StringDecoder.DecodeString(29372)
        '
        'Column207
        '
        Me.Column207.HeaderText = StringDecoder.DecodeString(29391)
        Me.Column207.Name = StringDecoder.DecodeString(29448)
        '
        'Column208
        '
        Me.Column208.HeaderText = StringDecoder.DecodeString(29467)
        Me.Column208.Name = StringDecoder.DecodeString(29494)
        '
        'Column209
        '
        Me.Column209.HeaderText = StringDecoder.DecodeString(27290)
        Me.Column209.Name = StringDecoder.DecodeString(29513)
        '
        'Column210
        '
        Me.Column210.HeaderText = StringDecoder.DecodeString(29532)
        Me.Column210.Name = StringDecoder.DecodeString(29565)
        '
        'Column211
        '
        Me.Column211.HeaderText = StringDecoder.DecodeString(29584)
        Me.Column211.Name = StringDecoder.DecodeString(29619)
        '
        'Column212
        '
        Me.Column212.HeaderText = StringDecoder.DecodeString(29638)
        Me.Column212.Name = StringDecoder.DecodeString(29679)
        '
        'Column213
        '
        Me.Column213.HeaderText = StringDecoder.DecodeString(29698)
        Me.Column213.Name = StringDecoder.DecodeString(29745)
        '
        'Column214
        '
        Me.Column214.HeaderText = StringDecoder.DecodeString(29764)
        Me.Column214.Name = StringDecoder.DecodeString(29809)
        '
        'Column215
        '
        Me.Column215.HeaderText = StringDecoder.DecodeString(29828)
        Me.Column215.Name = StringDecoder.DecodeString(29879)
        '
        'Column216
        '
        Me.Column216.HeaderText = StringDecoder.DecodeString(29898)
        Me.Column216.Name = StringDecoder.DecodeString(29943)
        '
        'Column217
        '
        Me.Column217.HeaderText = StringDecoder.DecodeString(29962)
        Me.Column217.Name = StringDecoder.DecodeString(30013)
        '
        'Column218
        '
        Me.Column218.HeaderText = StringDecoder.DecodeString(25317)
        Me.Column218.Name = StringDecoder.DecodeString(30032)
        '
        'Column219
        '
        Me.Column219.HeaderText = StringDecoder.DecodeString(25317)
        Me.Column219.Name = StringDecoder.DecodeString(30051)
        '
        'Column220
        '
        Me.Column220.HeaderText = StringDecoder.DecodeString(25317)
        Me.Column220.Name = StringDecoder.DecodeString(30070)
        '
        'Column221
        '
        Me.Column221.HeaderText = StringDecoder.DecodeString(25317)
        Me.Column221.Name = StringDecoder.DecodeString(30089)
        '
        'Column222
        '
        Me.Column222.HeaderText = StringDecoder.DecodeString(25317)
        Me.Column222.Name = StringDecoder.DecodeString(30108)
        '
        'Column223
        '
        Me.Column223.HeaderText = StringDecoder.DecodeString(25317)
        Me.Column223.Name = StringDecoder.DecodeString(30127)
        '
        'Column224
        '
        Me.Column224.HeaderText = StringDecoder.DecodeString(25317)
        Me.Column224.Name = StringDecoder.DecodeString(30146)
        '
        'Column183
        '
        Me.Column183.HeaderText = StringDecoder.DecodeString(30165)
        Me.Column183.Name = StringDecoder.DecodeString(30172)
        '
        'Column187
        '
        Me.Column187.HeaderText = StringDecoder.DecodeString(30191)
        Me.Column187.Name = StringDecoder.DecodeString(30218)
        '
        'Column246
        '
        Me.Column246.HeaderText = StringDecoder.DecodeString(30237)
        Me.Column246.Name = StringDecoder.DecodeString(30264)
        '
        'o_device_locations
        '
        Me.o_device_locations.AllowUserToResizeColumns = False
        Me.o_device_locations.AllowUserToResizeRows = False
        Me.o_device_locations.CausesValidation = False
        Me.o_device_locations.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.o_device_locations.ColumnHeadersVisible = False
        Me.o_device_locations.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn92, Me.DataGridViewTextBoxColumn93, Me.DataGridViewTextBoxColumn94, Me.DataGridViewTextBoxColumn95, Me.DataGridViewTextBoxColumn96, Me.DataGridViewTextBoxColumn97, Me.DataGridViewTextBoxColumn98, Me.DataGridViewTextBoxColumn99})
        Me.o_device_locations.EnableHeadersVisualStyles = False
        Me.o_device_locations.Location = New System.Drawing.Point(1328, 243)
        Me.o_device_locations.Margin = New System.Windows.Forms.Padding(2)
        Me.o_device_locations.MultiSelect = False
        Me.o_device_locations.Name = StringDecoder.DecodeString(30283)
        Me.o_device_locations.RowHeadersVisible = False
        Me.o_device_locations.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.o_device_locations.Size = New System.Drawing.Size(108, 124)
        Me.o_device_locations.TabIndex = 1247
        Me.o_device_locations.Visible = False
        '
        'DataGridViewTextBoxColumn92
        '
        Me.DataGridViewTextBoxColumn92.HeaderText = StringDecoder.DecodeString(25277)
        Me.DataGridViewTextBoxColumn92.Name = StringDecoder.DecodeString(30320)
        '
        'DataGridViewTextBoxColumn93
        '
        Me.DataGridViewTextBoxColumn93.HeaderText = StringDecoder.DecodeString(27597)
        Me.DataGridViewTextBoxColumn93.Name = StringDecoder.DecodeString(30375)
        '
        'DataGridViewTextBoxColumn94
        '
        Me.DataGridViewTextBoxColumn94.HeaderText = StringDecoder.DecodeString(30430)
        Me.DataGridViewTextBoxColumn94.Name = StringDecoder.DecodeString(30443)
        '
        'DataGridViewTextBoxColumn95
        '
        Me.DataGridViewTextBoxColumn95.HeaderText = StringDecoder.DecodeString(30498)
        Me.DataGridViewTextBoxColumn95.Name = StringDecoder.DecodeString(30515)
        '
        'DataGridViewTextBoxColumn96
        '
        Me.DataGridViewTextBoxColumn96.HeaderText = StringDecoder.DecodeString(30570)
        Me.DataGridViewTextBoxColumn96.Name = StringDecoder.DecodeString(30585)
        '
        'DataGridViewTextBoxColumn97
        '
        Me.DataGridViewTextBoxColumn97.HeaderText = StringDecoder.DecodeString(29089)
        Me.DataGridViewTextBoxColumn97.Name = StringDecoder.DecodeString(30640)
        '
        'DataGridViewTextBoxColumn98
        '
        Me.DataGridViewTextBoxColumn98.HeaderText = StringDecoder.DecodeString(29117)
        Me.DataGridViewTextBoxColumn98.Name = StringDecoder.DecodeString(30695)
        '
        'DataGridViewTextBoxColumn99
        '
        Me.DataGridViewTextBoxColumn99.HeaderText = StringDecoder.DecodeString(29147)
        Me.DataGridViewTextBoxColumn99.Name = StringDecoder.DecodeString(30750)
        '
        'o_user_my_devices
        '
        Me.o_user_my_devices.AllowUserToResizeColumns = False
        Me.o_user_my_devices.AllowUserToResizeRows = False
        Me.o_user_my_devices.CausesValidation = False
        Me.o_user_my_devices.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.o_user_my_devices.ColumnHeadersVisible = False
        Me.o_user_my_devices.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column192, Me.Column193, Me.Column190, Me.Column189, Me.Column191})
        Me.o_user_my_devices.EnableHeadersVisualStyles = False
        Me.o_user_my_devices.Location = New System.Drawing.Point(1328, 369)
        Me.o_user_my_devices.Margin = New System.Windows.Forms.Padding(2)
        Me.o_user_my_devices.MultiSelect = False
        Me.o_user_my_devices.Name = StringDecoder.DecodeString(30805)
        Me.o_user_my_devices.RowHeadersVisible = False
        Me.o_user_my_devices.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.o_user_my_devices.Size = New System.Drawing.Size(108, 124)
        Me.o_user_my_devices.TabIndex = 1248
        Me.o_user_my_devices.Visible = False
        '
        'Column192
        '
        Me.Column192.HeaderText = StringDecoder.DecodeString(25277)
        Me.Column192.Name = StringDecoder.DecodeString(30840)
        '
        'Column193
        '
        Me.Column193.HeaderText = StringDecoder.DecodeString(28405)
        Me.Column193.Name = StringDecoder.DecodeString(30859)
        '
        'Column190
        '
        Me.Column190.HeaderText = StringDecoder.DecodeString(13864)
        Me.Column190.Name = StringDecoder.DecodeString(30878)
        '
        'Column189
        '
        Me.Column189.HeaderText = StringDecoder.DecodeString(13317)
        Me.Column189.Name = StringDecoder.DecodeString(30897)
        '
        'Column191
        '
        Me.Column191.HeaderText = StringDecoder.DecodeString(16039)
        Me.Column191.Name = StringDecoder.DecodeString(30916)
        '
        'o_user_device_filters
        '
        Me.o_user_device_filters.AllowUserToResizeColumns = False
        Me.o_user_device_filters.AllowUserToResizeRows = False
        Me.o_user_device_filters.CausesValidation = False
        Me.o_user_device_filters.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.o_user_device_filters.ColumnHeadersVisible = False
        Me.o_user_device_filters.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn100, Me.DataGridViewTextBoxColumn101, Me.DataGridViewTextBoxColumn103, Me.DataGridViewTextBoxColumn104, Me.DataGridViewTextBoxColumn105, Me.DataGridViewTextBoxColumn106, Me.DataGridViewTextBoxColumn107, Me.DataGridViewTextBoxColumn108, Me.DataGridViewTextBoxColumn109, Me.DataGridViewTextBoxColumn110, Me.DataGridViewTextBoxColumn111, Me.DataGridViewTextBoxColumn112, Me.DataGridViewTextBoxColumn113})
        Me.o_user_device_filters.EnableHeadersVisualStyles = False
        Me.o_user_device_filters.Location = New System.Drawing.Point(1216, 371)
        Me.o_user_device_filters.Margin = New System.Windows.Forms.Padding(2)
        Me.o_user_device_filters.MultiSelect = False
        Me.o_user_device_filters.Name = StringDecoder.DecodeString(30935)
        Me.o_user_device_filters.RowHeadersVisible = False
        Me.o_user_device_filters.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.o_user_device_filters.Size = New System.Drawing.Size(108, 124)
        Me.o_user_device_filters.TabIndex = 1249
        Me.o_user_device_filters.Visible = False
        '
        'DataGridViewTextBoxColumn100
        '
        Me.DataGridViewTextBoxColumn100.HeaderText = StringDecoder.DecodeString(25277)
        Me.DataGridViewTextBoxColumn100.Name = StringDecoder.DecodeString(30978)
        '
        'DataGridViewTextBoxColumn101
        '
        Me.DataGridViewTextBoxColumn101.HeaderText = StringDecoder.DecodeString(28405)
        Me.DataGridViewTextBoxColumn101.Name = StringDecoder.DecodeString(31035)
        '
        'DataGridViewTextBoxColumn103
        '
        Me.DataGridViewTextBoxColumn103.HeaderText = StringDecoder.DecodeString(13317)
        Me.DataGridViewTextBoxColumn103.Name = StringDecoder.DecodeString(31092)
        '
        'DataGridViewTextBoxColumn104
        '
        Me.DataGridViewTextBoxColumn104.HeaderText = StringDecoder.DecodeString(16039)
        Me.DataGridViewTextBoxColumn104.Name = StringDecoder.DecodeString(31149)
        '
        'DataGridViewTextBoxColumn105
        '
        Me.DataGridViewTextBoxColumn105.HeaderText = StringDecoder.DecodeString(31206)
        Me.DataGridViewTextBoxColumn105.Name = StringDecoder.DecodeString(31223)
        '
        'DataGridViewTextBoxColumn106
        '
        Me.DataGridViewTextBoxColumn106.HeaderText = StringDecoder.DecodeString(31280)
        Me.DataGridViewTextBoxColumn106.Name = StringDecoder.DecodeString(31297)
        '
        'DataGridViewTextBoxColumn107
        '
        Me.DataGridViewTextBoxColumn107.HeaderText = StringDecoder.DecodeString(31354)
        Me.DataGridViewTextBoxColumn107.Name = StringDecoder.DecodeString(31371)
        '
        'DataGridViewTextBoxColumn108
        '
        Me.DataGridViewTextBoxColumn108.HeaderText = StringDecoder.DecodeString(31428)
        Me.DataGridViewTextBoxColumn108.Name = StringDecoder.DecodeString(31445)
        '
        'DataGridViewTextBoxColumn109
        '
        Me.DataGridViewTextBoxColumn109.HeaderText = StringDecoder.DecodeString(31502)
        Me.DataGridViewTextBoxColumn109.Name = StringDecoder.DecodeString(31519)
        '
        'DataGridViewTextBoxColumn110
        '
        Me.DataGridViewTextBoxColumn110.HeaderText = StringDecoder.DecodeString(31576)
        Me.DataGridViewTextBoxColumn110.Name = StringDecoder.DecodeString(31593)
        '
        'DataGridViewTextBoxColumn111
        '
        Me.DataGridViewTextBoxColumn111.HeaderText = StringDecoder.DecodeString(31650)
        Me.DataGridViewTextBoxColumn111.Name = StringDecoder.DecodeString(31667)
        '
        'DataGridViewTextBoxColumn112
        '
        Me.DataGridViewTextBoxColumn112.HeaderText = StringDecoder.DecodeString(31724)
        Me.DataGridViewTextBoxColumn112.Name = StringDecoder.DecodeString(31741)
        '
        'DataGridViewTextBoxColumn113
        '
        Me.DataGridViewTextBoxColumn113.HeaderText = StringDecoder.DecodeString(31798)
        Me.DataGridViewTextBoxColumn113.Name = StringDecoder.DecodeString(31815)
        '
        'o_subscription_values
        '
        Me.o_subscription_values.AllowUserToResizeColumns = False
        Me.o_subscription_values.AllowUserToResizeRows = False
        Me.o_subscription_values.CausesValidation = False
        Me.o_subscription_values.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.o_subscription_values.ColumnHeadersVisible = False
        Me.o_subscription_values.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn85, Me.DataGridViewTextBoxColumn102, Me.Column197, Me.DataGridViewTextBoxColumn114, Me.Column198, Me.Column196})
        Me.o_subscription_values.EnableHeadersVisualStyles = False
        Me.o_subscription_values.Location = New System.Drawing.Point(725, 477)
        Me.o_subscription_values.Margin = New System.Windows.Forms.Padding(2)
        Me.o_subscription_values.MultiSelect = False
        Me.o_subscription_values.Name = StringDecoder.DecodeString(31872)
        Me.o_subscription_values.RowHeadersVisible = False
        Me.o_subscription_values.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.o_subscription_values.Size = New System.Drawing.Size(106, 119)
        Me.o_subscription_values.TabIndex = 1250
        Me.o_subscription_values.Visible = False
        '
        'DataGridViewTextBoxColumn85
        '
        Me.DataGridViewTextBoxColumn85.HeaderText = StringDecoder.DecodeString(31915)
        Me.DataGridViewTextBoxColumn85.Name = StringDecoder.DecodeString(31936)
        '
        'DataGridViewTextBoxColumn102
        '
        Me.DataGridViewTextBoxColumn102.HeaderText = StringDecoder.DecodeString(31991)
        Me.DataGridViewTextBoxColumn102.Name = StringDecoder.DecodeString(32030)
        '
        'Column197
        '
        Me.Column197.HeaderText = StringDecoder.DecodeString(32087)
        Me.Column197.Name = StringDecoder.DecodeString(32106)
        '
        'DataGridViewTextBoxColumn114
        '
        Me.DataGridViewTextBoxColumn114.HeaderText = StringDecoder.DecodeString(32125)
        Me.DataGridViewTextBoxColumn114.Name = StringDecoder.DecodeString(32148)
        '
        'Column198
        '
        Me.Column198.HeaderText = StringDecoder.DecodeString(32205)
        Me.Column198.Name = StringDecoder.DecodeString(32226)
        '
        'Column196
        '
        Me.Column196.HeaderText = StringDecoder.DecodeString(32245)
        Me.Column196.Name = StringDecoder.DecodeString(32256)
        '
        'o_Web_Browser
        '
        Me.o_Web_Browser.Location = New System.Drawing.Point(376, 453)
        Me.o_Web_Browser.Margin = New System.Windows.Forms.Padding(2)
        Me.o_Web_Browser.MinimumSize = New System.Drawing.Size(13, 13)
        Me.o_Web_Browser.Name = StringDecoder.DecodeString(32275)
        Me.o_Web_Browser.Size = New System.Drawing.Size(167, 162)
        Me.o_Web_Browser.TabIndex = 1251
        '
        'o_unusable_volumes
        '
        Me.o_unusable_volumes.FormattingEnabled = True
        Me.o_unusable_volumes.Location = New System.Drawing.Point(1098, 371)
        Me.o_unusable_volumes.Margin = New System.Windows.Forms.Padding(2)
        Me.o_unusable_volumes.Name = StringDecoder.DecodeString(32302)
        Me.o_unusable_volumes.Size = New System.Drawing.Size(114, 134)
        Me.o_unusable_volumes.TabIndex = 1252
        '
        'o_service_instance_list
        '
        Me.o_service_instance_list.AllowUserToResizeColumns = False
        Me.o_service_instance_list.AllowUserToResizeRows = False
        Me.o_service_instance_list.CausesValidation = False
        Me.o_service_instance_list.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.o_service_instance_list.ColumnHeadersVisible = False
        Me.o_service_instance_list.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn115, Me.DataGridViewTextBoxColumn117})
        Me.o_service_instance_list.EnableHeadersVisualStyles = False
        Me.o_service_instance_list.Location = New System.Drawing.Point(992, 243)
        Me.o_service_instance_list.Margin = New System.Windows.Forms.Padding(2)
        Me.o_service_instance_list.MultiSelect = False
        Me.o_service_instance_list.Name = StringDecoder.DecodeString(32339)
        Me.o_service_instance_list.RowHeadersVisible = False
        Me.o_service_instance_list.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.o_service_instance_list.Size = New System.Drawing.Size(108, 124)
        Me.o_service_instance_list.TabIndex = 1253
        Me.o_service_instance_list.Visible = False
        '
        'DataGridViewTextBoxColumn115
        '
        Me.DataGridViewTextBoxColumn115.HeaderText = StringDecoder.DecodeString(25277)
        Me.DataGridViewTextBoxColumn115.Name = StringDecoder.DecodeString(32386)
        '
        'DataGridViewTextBoxColumn117
        '
        Me.DataGridViewTextBoxColumn117.HeaderText = StringDecoder.DecodeString(28499)
        Me.DataGridViewTextBoxColumn117.Name = StringDecoder.DecodeString(32443)
        '
        'o_schedule
        '
        Me.o_schedule.AllowUserToResizeColumns = False
        Me.o_schedule.AllowUserToResizeRows = False
        Me.o_schedule.CausesValidation = False
        Me.o_schedule.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.o_schedule.ColumnHeadersVisible = False
        Me.o_schedule.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column184, Me.Column248, Me.Column185, Me.Column186, Me.Column249, Me.Column247})
        Me.o_schedule.EnableHeadersVisualStyles = False
        Me.o_schedule.Location = New System.Drawing.Point(583, 494)
        Me.o_schedule.Margin = New System.Windows.Forms.Padding(2)
        Me.o_schedule.MultiSelect = False
        Me.o_schedule.Name = StringDecoder.DecodeString(32500)
        Me.o_schedule.RowHeadersVisible = False
        Me.o_schedule.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.o_schedule.Size = New System.Drawing.Size(99, 135)
        Me.o_schedule.TabIndex = 1254
        Me.o_schedule.Visible = False
        '
        'Column184
        '
        Me.Column184.HeaderText = StringDecoder.DecodeString(32521)
        Me.Column184.Name = StringDecoder.DecodeString(32530)
        '
        'Column248
        '
        Me.Column248.HeaderText = StringDecoder.DecodeString(32549)
        Me.Column248.Name = StringDecoder.DecodeString(32560)
        '
        'Column185
        '
        Me.Column185.HeaderText = StringDecoder.DecodeString(32579)
        Me.Column185.Name = StringDecoder.DecodeString(32588)
        '
        'Column186
        '
        Me.Column186.HeaderText = StringDecoder.DecodeString(32607)
        Me.Column186.Name = StringDecoder.DecodeString(32620)
        '
        'Column249
        '
        Me.Column249.HeaderText = StringDecoder.DecodeString(32639)
        Me.Column249.Name = StringDecoder.DecodeString(32658)
        '
        'Column247
        '
        Me.Column247.HeaderText = StringDecoder.DecodeString(32677)
        Me.Column247.Name = StringDecoder.DecodeString(32716)
        '
        'o_product_catalog
        '
        Me.o_product_catalog.AllowUserToResizeColumns = False
        Me.o_product_catalog.AllowUserToResizeRows = False
        Me.o_product_catalog.CausesValidation = False
        Me.o_product_catalog.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.o_product_catalog.ColumnHeadersVisible = False
        Me.o_product_catalog.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn116, Me.DataGridViewTextBoxColumn118, Me.DataGridViewTextBoxColumn119, Me.DataGridViewTextBoxColumn120, Me.DataGridViewTextBoxColumn121, Me.DataGridViewTextBoxColumn122, Me.DataGridViewTextBoxColumn123, Me.DataGridViewTextBoxColumn124, Me.DataGridViewTextBoxColumn125, Me.DataGridViewTextBoxColumn126, Me.DataGridViewTextBoxColumn127, Me.DataGridViewTextBoxColumn128, Me.DataGridViewTextBoxColumn129, Me.DataGridViewTextBoxColumn130})
        Me.o_product_catalog.EnableHeadersVisualStyles = False
        Me.o_product_catalog.Location = New System.Drawing.Point(1123, 45)
        Me.o_product_catalog.Margin = New System.Windows.Forms.Padding(2)
        Me.o_product_catalog.MultiSelect = False
        Me.o_product_catalog.Name = StringDecoder.DecodeString(32735)
        Me.o_product_catalog.RowHeadersVisible = False
        Me.o_product_catalog.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.o_product_catalog.Size = New System.Drawing.Size(99, 135)
        Me.o_product_catalog.TabIndex = 1255
        Me.o_product_catalog.Visible = False
        '
        'DataGridViewTextBoxColumn116
        '
        Me.DataGridViewTextBoxColumn116.HeaderText = StringDecoder.DecodeString(13235)
        Me.DataGridViewTextBoxColumn116.Name = StringDecoder.DecodeString(32770)
        '
        'DataGridViewTextBoxColumn118
        '
        Me.DataGridViewTextBoxColumn118.HeaderText = StringDecoder.DecodeString(13317)
        Me.DataGridViewTextBoxColumn118.Name = StringDecoder.DecodeString(32827)
        Me.DataGridViewTextBoxColumn118.Width = 30
        '
        'DataGridViewTextBoxColumn119
        '
        Me.DataGridViewTextBoxColumn119.HeaderText = StringDecoder.DecodeString(13391)
        Me.DataGridViewTextBoxColumn119.Name = StringDecoder.DecodeString(32884)
        '
        'DataGridViewTextBoxColumn120
        '
        Me.DataGridViewTextBoxColumn120.HeaderText = StringDecoder.DecodeString(12239)
        Me.DataGridViewTextBoxColumn120.Name = StringDecoder.DecodeString(32941)
        '
        'DataGridViewTextBoxColumn121
        '
        Me.DataGridViewTextBoxColumn121.HeaderText = StringDecoder.DecodeString(13524)
        Me.DataGridViewTextBoxColumn121.Name = StringDecoder.DecodeString(32998)
        '
        'DataGridViewTextBoxColumn122
        '
        Me.DataGridViewTextBoxColumn122.HeaderText = StringDecoder.DecodeString(13590)
        Me.DataGridViewTextBoxColumn122.Name = StringDecoder.DecodeString(33055)
        '
        'DataGridViewTextBoxColumn123
        '
        Me.DataGridViewTextBoxColumn123.HeaderText = StringDecoder.DecodeString(13632)
        Me.DataGridViewTextBoxColumn123.Name = StringDecoder.DecodeString(33112)
        '
        'DataGridViewTextBoxColumn124
        '
        Me.DataGridViewTextBoxColumn124.HeaderText = StringDecoder.DecodeString(13676)
        Me.DataGridViewTextBoxColumn124.Name = StringDecoder.DecodeString(33169)
        '
        'DataGridViewTextBoxColumn125
        '
        Me.DataGridViewTextBoxColumn125.HeaderText = StringDecoder.DecodeString(13710)
        Me.DataGridViewTextBoxColumn125.Name = StringDecoder.DecodeString(33226)
        '
        'DataGridViewTextBoxColumn126
        '
        Me.DataGridViewTextBoxColumn126.HeaderText = StringDecoder.DecodeString(13748)
        Me.DataGridViewTextBoxColumn126.Name = StringDecoder.DecodeString(33283)
        '
        'DataGridViewTextBoxColumn127
        '
        Me.DataGridViewTextBoxColumn127.HeaderText = StringDecoder.DecodeString(13790)
        Me.DataGridViewTextBoxColumn127.Name = StringDecoder.DecodeString(33340)
        '
        'DataGridViewTextBoxColumn128
        '
        Me.DataGridViewTextBoxColumn128.HeaderText = StringDecoder.DecodeString(13824)
        Me.DataGridViewTextBoxColumn128.Name = StringDecoder.DecodeString(33397)
        '
        'DataGridViewTextBoxColumn129
        '
        Me.DataGridViewTextBoxColumn129.HeaderText = StringDecoder.DecodeString(13864)
        Me.DataGridViewTextBoxColumn129.Name = StringDecoder.DecodeString(33454)
        '
        'DataGridViewTextBoxColumn130
        '
        Me.DataGridViewTextBoxColumn130.HeaderText = StringDecoder.DecodeString(13896)
        Me.DataGridViewTextBoxColumn130.Name = StringDecoder.DecodeString(33511)
        '
        'frm_Data
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1490, 632)
        Me.ControlBox = False
        Me.Controls.Add(Me.o_product_catalog)
        Me.Controls.Add(Me.o_schedule)
        Me.Controls.Add(Me.o_service_instance_list)
        Me.Controls.Add(Me.o_unusable_volumes)
        Me.Controls.Add(Me.o_Web_Browser)
        Me.Controls.Add(Me.o_subscription_values)
        Me.Controls.Add(Me.o_user_device_filters)
        Me.Controls.Add(Me.o_user_my_devices)
        Me.Controls.Add(Me.o_device_locations)
        Me.Controls.Add(Me.o_customer_details)
        Me.Controls.Add(Me.o_device_data)
        Me.Controls.Add(Me.o_ftp_accounts)
        Me.Controls.Add(Me.event_save_list)
        Me.Controls.Add(Me.o_user_config)
        Me.Controls.Add(Me.o_finger)
        Me.Controls.Add(Me.o_template)
        Me.Controls.Add(Me.o_node_commands)
        Me.Controls.Add(Me.o_log_list)
        Me.Controls.Add(Me.o_system_list)
        Me.Controls.Add(Me.o_node_command_options)
        Me.Controls.Add(Me.Panel6)
        Me.Controls.Add(Me.ListBox1)
        Me.Controls.Add(Me.o_device_command_list)
        Me.Controls.Add(Me.o_config_list)
        Me.Controls.Add(Me.o_email_list)
        Me.Controls.Add(Me.o_controller_list)
        Me.Controls.Add(Me.o_category_list)
        Me.Controls.Add(Me.o_node_list)
        Me.Controls.Add(Me.o_event_list)
        Me.Controls.Add(Me.o_device_specification)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = StringDecoder.DecodeString(33568)
        Me.Text = StringDecoder.DecodeString(33585)
        CType(Me.o_node_commands, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.o_log_list, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.o_system_list, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        CType(Me.o_device_command_list, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.o_config_list, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.o_email_list, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.o_controller_list, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.o_category_list, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.o_node_list, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.o_event_list, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.o_device_specification, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.o_template, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.o_finger, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.o_user_config, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.o_ftp_accounts, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.o_device_data, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.o_customer_details, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.o_device_locations, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.o_user_my_devices, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.o_user_device_filters, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.o_subscription_values, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.o_service_instance_list, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.o_schedule, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.o_product_catalog, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
