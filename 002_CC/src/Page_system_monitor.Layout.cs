/*
 * Builds the system-monitor page's control tree from compiled XAML and connects it to code.
 * InitializeComponent loads the markup, gives this control the markup's name scope, sets the
 * loaded tree as Content and then calls ConnectLayout. ConnectLayout fills the internal fields by
 * name through Find<T>. Only after every lookup does it attach handlers to radio buttons, sliders,
 * combo boxes, buttons and the check box. The name scope has to be set first, because Find<T>
 * searches this control's own scope and finds no names without it. The filled fields are the state
 * that the page's handlers and other code use to read and change the controls.
 */
using System.CodeDom.Compiler;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Shapes;
using CC.UControl;

namespace CC
{
    public partial class Page_system_monitor : UserControl
    {
        /// <summary>
        /// Holds this same instance. ConnectLayout assigns it directly rather than looking it up by
        /// name, so it is the one field here that cannot end up null after that call.
        /// </summary>
        internal Page_system_monitor userControl;
        /// <summary>
        /// Every field from here down stays null until ConnectLayout runs. Each one is filled by a
        /// name lookup, and a lookup that finds nothing, or finds an element of another type,
        /// leaves the field null without any error.
        /// </summary>
        internal Grid page_system_monitor;
        /// <summary>
        /// The four background rectangles get no handler in ConnectLayout. Anything that changes
        /// their fill, size or visibility at run time has to do it through these fields, and only
        /// after ConnectLayout has filled them; before that the fields are still null.
        /// </summary>
        internal Rectangle bg_system_info_dgpu;
        internal Rectangle bg_system_setting;
        internal Rectangle bg_system_setting_tab;
        internal Rectangle bg_system_setting_tab_shadow;
        /// <summary>
        /// The fields declared after info_temp_fan_cpu repeat many names from this group with a
        /// digit added, such as T_unit1, T_temp1 and F_speed2. In code, that suffix, not a GPU or
        /// CPU prefix, is often the only thing that tells the two sets apart.
        /// </summary>
        internal Grid info_temp_fan_gpu;
        /// <summary>
        /// The layer numbering carries on into the second group as system_temperature_layer3 and
        /// layer4 instead of restarting at 1. A layer number alone therefore picks out one
        /// rectangle across both groups.
        /// </summary>
        internal Rectangle system_temperature_layer1;
        internal Rectangle system_temperature_layer2;
        /// <summary>
        /// This field holds an Image element, not a bitmap; the _png ending is only part of its
        /// x:Name. Nothing here reads or sets its Source. The same name with 1 appended, declared
        /// further down, is a separate element with its own field.
        /// </summary>
        internal Image Image_Page_SystemMonitor_system_gpu_temperature_layer3_png;
        /// <summary>
        /// T_100 down to T_0 are six TextBlocks with no handler and no binding created in this
        /// code. Their text is whatever the markup gives them or whatever code later writes to
        /// Text. The digits in the field names are never read as numbers.
        /// </summary>
        internal TextBlock T_100;
        internal TextBlock T_80;
        internal TextBlock T_60;
        internal TextBlock T_40;
        internal TextBlock T_20;
        internal TextBlock T_0;
        internal TextBlock T_unit;
        internal TextBlock T_temp;
        /// <summary>
        /// Both needle layers are Rectangles with nothing attached to them here. Moving or turning
        /// them has to be done by code that changes their properties through these fields.
        /// ConnectLayout creates no animation or transform for them.
        /// </summary>
        internal Rectangle GPUTemp_needle_layer1;
        internal Rectangle GPUTemp_needle_layer2;
        /// <summary>
        /// GPUTemp_value is a TextBlock, so it only shows a string. Code that displays a number in
        /// it has to format that number itself before assigning Text.
        /// </summary>
        internal TextBlock GPUTemp_value;
        internal Grid grid_GPUfan;
        /// <summary>
        /// Typed as the page's own fan control. The lookup returns null, not a wrong-typed
        /// reference, if the element with this name is ever changed to another control type.
        /// </summary>
        internal UserControl_FAN UC_FAN_GPU;
        /// <summary>
        /// F_speed, F_RPM, F_unit and the two _value TextBlocks after them are five independent
        /// elements. Writing Text on one leaves the others as they were, and nothing here keeps the
        /// percentage and RPM values consistent with each other.
        /// </summary>
        internal TextBlock F_speed;
        internal TextBlock F_RPM;
        internal TextBlock F_unit;
        internal TextBlock T_GPUFan_percent_value;
        internal TextBlock T_GPUFan_RPM_value;
        internal Grid info_temp_fan_cpu;
        internal Rectangle system_temperature_layer3;
        internal Rectangle system_temperature_layer4;
        internal Image Image_Page_SystemMonitor_system_gpu_temperature_layer3_png1;
        /// <summary>
        /// T_1 to T_6 are six TextBlocks declared in this second group at the point where T_100 to
        /// T_0 sit in the first. Their names share no pattern with those, so matching an element in
        /// one group to its twin in the other has to go by markup position, not by name.
        /// </summary>
        internal TextBlock T_1;
        internal TextBlock T_2;
        internal TextBlock T_3;
        internal TextBlock T_4;
        internal TextBlock T_5;
        internal TextBlock T_6;
        /// <summary>
        /// Here the value TextBlock, T_cpu_temp_value, is declared before T_unit1 and T_temp1,
        /// while in the first group GPUTemp_value comes after its unit and title. Lookups go by
        /// name only, so declaration order has no effect on which element a field receives.
        /// </summary>
        internal TextBlock T_cpu_temp_value;
        internal TextBlock T_unit1;
        internal TextBlock T_temp1;
        internal Rectangle CPUTemp_needle_layer1;
        internal Rectangle CPUTemp_needle_layer2;
        internal Grid grid_CPUfan;
        /// <summary>
        /// UC_FAN_CPU has the same type as UC_FAN_GPU, so the two differ only by x:Name. Names
        /// within one name scope must be unique: markup that repeats a name makes LoadComponent
        /// throw, before ConnectLayout ever runs.
        /// </summary>
        internal UserControl_FAN UC_FAN_CPU;
        internal TextBlock F_speed2;
        internal TextBlock F_RPM2;
        internal TextBlock F_unit2;
        internal TextBlock T_CPUFan_percent_value;
        internal TextBlock T_CPUFan_RPM_value;
        /// <summary>
        /// Info_Clock begins with a capital I, unlike info_Clock_GPU, info_Clock_CPU and
        /// info_status. The lookup string copies that capital, so changing the field's case without
        /// changing the markup name would leave the field null.
        /// </summary>
        internal Grid Info_Clock;
        internal Image Image_Page_SystemMonitor_clock_clock_dotted_line_png;
        internal Grid GPU_VRAM_Clock_layer;
        /// <summary>
        /// R_mem5 to R_mem1 are declared counting down, while R_mem1_layer to R_mem5_layer count
        /// up. Each rectangle is fetched by its own name, so neither order matters to
        /// ConnectLayout; only the names tie a field to its element.
        /// </summary>
        internal Rectangle R_mem5;
        internal Rectangle R_mem4;
        internal Rectangle R_mem3;
        internal Rectangle R_mem2;
        internal Rectangle R_mem1;
        internal Rectangle R_mem1_layer;
        internal Rectangle R_mem2_layer;
        internal Rectangle R_mem3_layer;
        internal Rectangle R_mem4_layer;
        internal Rectangle R_mem5_layer;
        /// <summary>
        /// VRAMClock_Value, and RAMClock_Value further down, are TextBlocks with no binding created
        /// here. A clock reading reaches them only as a string that code assigns to Text.
        /// </summary>
        internal TextBlock VRAMClock_Value;
        /// <summary>
        /// T_clock_1_Copy through T_clock_1_Copy17 are eighteen TextBlocks in two runs of nine, one
        /// after VRAMClock_Value and one after RAMClock_Value. No field named T_clock_1 exists, so
        /// the Copy names stand alone, and each one needs its own matching markup name.
        /// </summary>
        internal TextBlock T_clock_1_Copy;
        internal TextBlock T_clock_1_Copy1;
        internal TextBlock T_clock_1_Copy2;
        internal TextBlock T_clock_1_Copy3;
        internal TextBlock T_clock_1_Copy4;
        internal TextBlock T_clock_1_Copy5;
        internal TextBlock T_clock_1_Copy6;
        internal TextBlock T_clock_1_Copy7;
        internal TextBlock T_clock_1_Copy8;
        /// <summary>
        /// The rectangle names in this run use two spellings: R_CPU_mem1 with an underscore and
        /// R_CPUmem1_layer without one. Each lookup string copies its field name letter for letter,
        /// so both spellings have to stay as they are in the markup.
        /// </summary>
        internal Grid CPU_RAM_Clock_layer;
        internal Rectangle R_CPU_mem5;
        internal Rectangle R_CPU_mem4;
        internal Rectangle R_CPU_mem3;
        internal Rectangle R_CPU_mem2;
        internal Rectangle R_CPU_mem1;
        internal Rectangle R_CPUmem1_layer;
        internal Rectangle R_CPUmem2_layer;
        internal Rectangle R_CPUmem3_layer;
        internal Rectangle R_CPUmem4_layer;
        internal Rectangle R_CPUmem5_layer;
        internal TextBlock RAMClock_Value;
        internal TextBlock T_clock_1_Copy9;
        internal TextBlock T_clock_1_Copy10;
        internal TextBlock T_clock_1_Copy11;
        internal TextBlock T_clock_1_Copy12;
        internal TextBlock T_clock_1_Copy13;
        internal TextBlock T_clock_1_Copy14;
        internal TextBlock T_clock_1_Copy15;
        internal TextBlock T_clock_1_Copy16;
        internal TextBlock T_clock_1_Copy17;
        /// <summary>
        /// T_VRAM and T_RAM are declared after both clock runs rather than inside them. As with
        /// every field here, that placement says nothing about where the elements sit in the markup
        /// tree.
        /// </summary>
        internal TextBlock T_VRAM;
        internal TextBlock T_RAM;
        /// <summary>
        /// UC_GPUCoreClock and UC_CPUCoreClock share the type UserControl_CoreClock. ConnectLayout
        /// attaches no handler to either, so any event they raise is not handled from here.
        /// </summary>
        internal UserControl_CoreClock UC_GPUCoreClock;
        internal Grid info_Clock_GPU;
        internal TextBlock info_GPU;
        internal TextBlock GPU_Unit2;
        /// <summary>
        /// GPU_NAME_Value is a TextBlock, so how a long string fits is left to its TextWrapping and
        /// TextTrimming settings, which this code does not set.
        /// </summary>
        internal TextBlock GPU_NAME_Value;
        internal Image ic_gpu_name;
        internal TextBlock T_GPU_BASE;
        internal TextBlock GPU_Unit;
        internal TextBlock T_Utilization;
        internal TextBlock T_GPU_BOOST;
        internal TextBlock GPU_Unit1;
        internal TextBlock GPU_BASE_Value;
        internal TextBlock GPU_BOOST_Value;
        internal TextBlock GPU_util_value;
        /// <summary>
        /// gpu_unilization_layer3 is a Grid sitting between two Rectangles that share its name
        /// pattern. If its markup element is ever made a Rectangle too, both this field's declared
        /// type and its Find&lt;Grid&gt; call have to change with it. The spelling unilization must
        /// also be kept on both sides.
        /// </summary>
        internal Rectangle gpu_unilization_layer1;
        internal Grid gpu_unilization_layer3;
        internal Rectangle gpu_unilization_layer2;
        internal Image Image_Page_SystemMonitor_clock_gpu_clock_layer3_png;
        /// <summary>
        /// GPU_Core_Value2, GPU_Core_Value1 and GPU_Core_Value are three separate TextBlocks,
        /// declared with the suffix counting down. The CPU group repeats the same three names with
        /// a CPU prefix, and the two sets share no field.
        /// </summary>
        internal TextBlock GPU_Core_Value2;
        internal TextBlock GPU_Core_Value1;
        internal TextBlock GPU_Core_Value;
        /// <summary>
        /// These two radio buttons are wired only to Checked. Clicking the one already selected
        /// raises nothing, and setting IsChecked to true from code runs the same handler as a user
        /// click.
        /// </summary>
        internal RadioButton RBTN_GPU1;
        internal RadioButton RBTN_GPU2;
        internal UserControl_CoreClock UC_CPUCoreClock;
        internal Grid info_Clock_CPU;
        internal TextBlock info_CPU;
        internal TextBlock CPU_Unit3;
        internal TextBlock CPU_NAME_Value;
        /// <summary>
        /// ic_gpu_name1 and, further down, Image_Page_SystemMonitor_clock_gpu_clock_layer3_png1
        /// keep gpu in their names although they are declared in the CPU clock run. The strings
        /// passed to Find match those names, so renaming only one side would leave the field null.
        /// </summary>
        internal Image ic_gpu_name1;
        /// <summary>
        /// T_CPU_TurboMin and T_CPU_TurboMax are declared where the GPU run has T_GPU_BASE and
        /// T_GPU_BOOST. CPU_TurboMin_Value and CPU_TurboMax_Value follow as their value TextBlocks.
        /// None of them has a handler.
        /// </summary>
        internal TextBlock T_CPU_TurboMin;
        internal TextBlock CPU_Unit4;
        internal TextBlock T_CPU_util;
        internal TextBlock T_CPU_TurboMax;
        internal TextBlock CPU_Unit5;
        internal TextBlock CPU_TurboMin_Value;
        internal TextBlock CPU_TurboMax_Value;
        internal TextBlock CPU_util_value;
        /// <summary>
        /// As in the GPU run, layer3 here is a Grid between two Rectangles, and the field names and
        /// lookup strings use the same unilization spelling.
        /// </summary>
        internal Rectangle cpu_unilization_layer1;
        internal Grid cpu_unilization_layer3;
        internal Rectangle cpu_unilization_layer2;
        internal Image Image_Page_SystemMonitor_clock_gpu_clock_layer3_png1;
        internal TextBlock CPU_Core_Value2;
        internal TextBlock CPU_Core_Value1;
        internal TextBlock CPU_Core_Value;
        /// <summary>
        /// Setting and the pane Grids Setting_GPU, Setting_FAN, Setting_MEM and Setting_CPU receive
        /// no handler of their own. In that part of the page, the wired controls are the four RBTN_
        /// tab buttons declared near the end of the fields.
        /// </summary>
        internal Grid Setting;
        internal Grid Setting_GPU;
        internal Image Image_Page_SystemMonitor_CPUGPUSetting_ic_gpu_setting_png;
        internal TextBlock T_GPUSET;
        /// <summary>
        /// SP_GPUOC, SP_G0 and SP_G1 are StackPanels. Their child order, which decides how the GPU
        /// settings are stacked, comes from the markup and is not changed in this code.
        /// </summary>
        internal StackPanel SP_GPUOC;
        internal StackPanel SP_G0;
        internal StackPanel SP_G1;
        internal Grid G_GPUOC1;
        internal Grid grid_GPU_Core_inc;
        internal Image Image_Page_SystemMonitor_CPUGPUSetting_icon_core_increment_png;
        /// <summary>
        /// R_sliderGPU_CoreINC is a Rectangle declared next to slider_CoreInc, and T_CoreIncMin and
        /// T_CoreIncMax are plain TextBlocks. No binding ties their text to the slider's Minimum
        /// and Maximum, so changing the range from code leaves the shown limits as they were.
        /// </summary>
        internal Rectangle R_sliderGPU_CoreINC;
        internal TextBlock T_CoreIncMin;
        internal TextBlock T_CoreIncMax;
        /// <summary>
        /// Each slider in the settings panes is paired with a combo box next to it. Both controls
        /// are wired to their own change handler, and WPF raises ValueChanged and SelectionChanged
        /// for changes made from code as well as by the user.
        /// </summary>
        internal Slider slider_CoreInc;
        /// <summary>
        /// G_T_GPU_CoreINC is a Grid and T_GPU_CoreINC is a TextBlock with almost the same name.
        /// Because Find is typed, swapping their two lookup strings would leave both fields null
        /// rather than holding the wrong elements.
        /// </summary>
        internal Grid G_T_GPU_CoreINC;
        internal TextBlock T_GPU_CoreINC;
        /// <summary>
        /// comboBox_GPUMinc is paired with slider_CoreInc only because it is subscribed right after
        /// it in ConnectLayout; the names Minc and CoreInc share nothing. The same holds for
        /// comboBox_VRAMinc and slider_VRAMInc.
        /// </summary>
        internal ComboBox comboBox_GPUMinc;
        internal Grid grid_GPU_MEM_inc;
        internal Image Image_Page_SystemMonitor_CPUGPUSetting_icon_memory_increment_png;
        internal Rectangle R_sliderGPU_CoreINC1;
        internal TextBlock T_MEMIncMin;
        internal TextBlock T_MEMIncMax;
        /// <summary>
        /// Slider.Value is a double. Unless the markup turns on IsSnapToTickEnabled with suitable
        /// ticks, which this code does not set, a dragged value such as 12.37 reaches the handler
        /// unrounded. Any whole-number step has to be made by code.
        /// </summary>
        internal Slider slider_VRAMInc;
        internal Grid G_T_GPU_MemINC;
        internal TextBlock T_GPU_MemINC;
        internal ComboBox comboBox_VRAMinc;
        /// <summary>
        /// Image_Page_SystemMonitor_CPUGPUSetting_btn_gpu1_nomal_png and its 1-suffixed twin are
        /// Image elements, not buttons, despite the btn in their names. Neither receives a Click or
        /// any other handler here.
        /// </summary>
        internal Image Image_Page_SystemMonitor_CPUGPUSetting_btn_gpu1_nomal_png;
        internal StackPanel SP_G2;
        internal Grid G_GPUOC2;
        /// <summary>
        /// GPUOC2_line, like path, path1, path2 and path_Copy, is System.Windows.Shapes.Path, the
        /// only Path type imported here. Adding a using for System.IO would make the bare name Path
        /// ambiguous, and these declarations would stop compiling.
        /// </summary>
        internal Path GPUOC2_line;
        internal Grid grid_GPU_Core_inc1;
        internal Image Image_Page_SystemMonitor_CPUGPUSetting_icon_core_increment_png1;
        internal Rectangle R_sliderGPU_CoreINC2;
        internal TextBlock T_CoreIncMin1;
        internal TextBlock T_CoreIncMax1;
        /// <summary>
        /// slider_CoreInc1 and the fields ending in 1 after it form a second set of the same
        /// controls as the unsuffixed ones. ConnectLayout wires them to handlers whose names also
        /// end in 1, so the two sets never share a handler.
        /// </summary>
        internal Slider slider_CoreInc1;
        internal Grid G_T_GPU_CoreINC1;
        internal TextBlock T_GPU_CoreINC1;
        internal ComboBox comboBox_GPUMinc1;
        internal Grid grid_GPU_MEM_inc1;
        internal Image Image_Page_SystemMonitor_CPUGPUSetting_icon_memory_increment_png1;
        internal Rectangle R_sliderGPU_CoreINC3;
        internal TextBlock T_MEMIncMin1;
        internal TextBlock T_MEMIncMax1;
        internal Slider slider_VRAMInc1;
        internal Grid G_T_GPU_MemINC1;
        internal TextBlock T_GPU_MemINC1;
        internal ComboBox comboBox_VRAMinc1;
        internal Image Image_Page_SystemMonitor_CPUGPUSetting_btn_gpu1_nomal_png1;
        /// <summary>
        /// Grid_save_reset_GPU and WP_save_reset_GPU are layout containers with no handler. In this
        /// run, only BTN_Reset_GPUOC and BTN_SAVE_GPUOC are wired, each to its own Click handler.
        /// </summary>
        internal Grid Grid_save_reset_GPU;
        internal WrapPanel WP_save_reset_GPU;
        /// <summary>
        /// BTN_Reset_GPUOC and BTN_SAVE_GPUOC are standard Buttons. A disabled button raises no
        /// Click, so code that sets IsEnabled to false on either one stops its handler from
        /// running.
        /// </summary>
        internal Button BTN_Reset_GPUOC;
        internal Button BTN_SAVE_GPUOC;
        /// <summary>
        /// Setting_FAN opens the fan pane run. Its Save and Reset buttons are declared before its
        /// slider and mode buttons, but like every field here they are found by name, so that order
        /// plays no part.
        /// </summary>
        internal Grid Setting_FAN;
        internal Grid Grid_save_reset_fan;
        internal WrapPanel WP_save_reset_fan;
        /// <summary>
        /// BTN_Reset_Fan and BTN_SAVE_Fan end in Fan rather than the OC used by the other panes'
        /// buttons. The handler names follow the button names, so each pair stays matched by name.
        /// </summary>
        internal Button BTN_Reset_Fan;
        internal Button BTN_SAVE_Fan;
        internal Image Image_Page_SystemMonitor_CPUGPUSetting_ic_gpu_setting_png_Copy;
        internal TextBlock T_FANSET;
        internal Grid grid_fan_auto;
        internal Path path2;
        internal Rectangle R_slider_fan_auto_offset;
        internal TextBlock T_FanAuto_;
        internal TextBlock T_FanAutoOffset;
        internal TextBlock T_FanAutoMin;
        internal TextBlock T_FanAutoMax;
        /// <summary>
        /// T_FanAutoMin and T_FanAutoMax are TextBlocks with no tie to this slider's Minimum and
        /// Maximum. A range changed from code does not show in them unless code also rewrites their
        /// Text.
        /// </summary>
        internal Slider slider_FAN_AutoOffset;
        internal ComboBox comboBox_FanAutoOffset;
        internal Grid grid_fan_custom;
        internal Path path1;
        /// <summary>
        /// The custom fan tables are declared in the order GPU2, GPU1, CPU, while the radio buttons
        /// after them run CPU, GPU1, GPU2. Fields are found by name, so that order does not pair a
        /// table with a button; only the names do.
        /// </summary>
        internal StackPanel SP_customFan3;
        internal StackPanel SP_FanTable_GPU2;
        /// <summary>
        /// UC_FanTable_GPU2, UC_FanTable_GPU1 and UC_FanTable_CPU are three separate
        /// UserControl_FanTable2 elements. ConnectLayout attaches no handler to any of them.
        /// </summary>
        internal UserControl_FanTable2 UC_FanTable_GPU2;
        internal StackPanel SP_customFan2;
        internal StackPanel SP_FanTable_GPU1;
        internal UserControl_FanTable2 UC_FanTable_GPU1;
        internal StackPanel SP_customFan1;
        internal StackPanel SP_FanTable_CPU;
        internal UserControl_FanTable2 UC_FanTable_CPU;
        internal RadioButton RB_customFanCPU;
        internal RadioButton RB_customFanGPU1;
        internal RadioButton RB_customFanGPU2;
        /// <summary>
        /// The four fan-mode buttons are the only radio buttons wired to both Checked and Click.
        /// Checked runs whenever a button becomes selected, including from code. Click runs only on
        /// a user action, and also when the user clicks the mode that is already selected.
        /// </summary>
        internal RadioButton RB_FAN_auto;
        /// <summary>
        /// RB_FAN_max and RB_FAN_Maxq differ only by a trailing q, and each has its own pair of
        /// Checked and Click handlers. Mixing the two up in a lookup string or a subscription would
        /// leave a field null or wire one button to the other's handler.
        /// </summary>
        internal RadioButton RB_FAN_max;
        internal RadioButton RB_FAN_custom;
        internal RadioButton RB_FAN_Maxq;
        internal Grid Setting_MEM;
        internal Path path_Copy;
        internal Image Image_Page_SystemMonitor_CPUGPUSetting_ic_gpu_setting_png_Copy1;
        internal TextBlock T_MEMSET;
        /// <summary>
        /// Grid_save_reset_GPU_Copy1 and WP_save_reset_GPU2 keep GPU in their names, although they
        /// are declared in the memory run beside BTN_Reset_MemoryOC and BTN_SAVE_MemoryOC. Their
        /// lookup strings use those names as written.
        /// </summary>
        internal Grid Grid_save_reset_GPU_Copy1;
        internal WrapPanel WP_save_reset_GPU2;
        internal Button BTN_Reset_MemoryOC;
        internal Button BTN_SAVE_MemoryOC;
        internal StackPanel SP_P_Copy;
        internal StackPanel SP_P;
        /// <summary>
        /// t_DIMMprofile is a TextBlock with no handler. The chosen profile is held as IsChecked on
        /// the four RB_MEM_ buttons after it.
        /// </summary>
        internal TextBlock t_DIMMprofile;
        /// <summary>
        /// The memory profile buttons are wired only to Click. Selecting one from code (IsChecked =
        /// true) runs no handler from this wiring, and a user click on the current profile still
        /// runs its handler.
        /// </summary>
        internal RadioButton RB_MEM_Default;
        internal RadioButton RB_MEM_Custom;
        internal RadioButton RB_MEM_XMP1;
        internal RadioButton RB_MEM_XMP2;
        /// <summary>
        /// SV_MemorySetting is a ScrollViewer. This code neither reads nor sets a scroll offset on
        /// it, and no scrolling event is subscribed.
        /// </summary>
        internal ScrollViewer SV_MemorySetting;
        internal StackPanel SP_T;
        internal StackPanel SP_t_value;
        internal StackPanel SP_t;
        /// <summary>
        /// In the declarations, the unsuffixed timing names, led by t_tCL2, follow SP_t. The
        /// 1-suffixed ones follow SP_t_defult, the 3-suffixed ones SP_t_xpm1 and the 4-suffixed
        /// ones SP_t_xpm2. t_tCL, with no digit, stands apart after t_V1.
        /// </summary>
        internal TextBlock t_tCL2;
        internal TextBlock t_tRCD;
        internal TextBlock t_tRas;
        internal TextBlock t_tFAW;
        internal TextBlock t_tRFC;
        internal TextBlock t_tRRD;
        internal TextBlock t_tRTP;
        internal TextBlock t_tWR;
        internal TextBlock t_tWTR;
        /// <summary>
        /// The voltage names mix case: t_v here, t_V1, t_V3 and t_V4 elsewhere, and box_tV2 for the
        /// combo box. Each lookup string repeats its field's spelling, so those differences have to
        /// survive any rename in the markup.
        /// </summary>
        internal TextBlock t_v;
        /// <summary>
        /// SP_t_defult and SP_t_defult_Copy keep that spelling in both the field and the lookup
        /// string. Correcting it in only one place would leave the field null.
        /// </summary>
        internal StackPanel SP_t_defult;
        internal TextBlock t_tCL1;
        internal TextBlock t_tRCD1;
        internal TextBlock t_tRas1;
        internal TextBlock t_tFAW1;
        internal TextBlock t_tRFC1;
        internal TextBlock t_tRRD1;
        internal TextBlock t_tRTP1;
        internal TextBlock t_tWR1;
        internal TextBlock t_tWTR1;
        internal TextBlock t_V1;
        internal TextBlock t_tCL;
        internal StackPanel SP_t_custom;
        /// <summary>
        /// All ten custom timing boxes share one SelectionChanged handler. That handler can tell
        /// them apart only through the sender argument.
        /// </summary>
        internal ComboBox box_tCL2;
        /// <summary>
        /// box_tCL2 shares its stem and digit with the TextBlock t_tCL2. They are distinct elements
        /// of different types, and only the box has a handler.
        /// </summary>
        internal ComboBox box_tRCD2;
        internal ComboBox box_tRas2;
        internal ComboBox box_tFAW2;
        internal ComboBox box_tRFC2;
        internal ComboBox box_tRRD2;
        internal ComboBox box_tRTP2;
        internal ComboBox box_tWR2;
        internal ComboBox box_tWTR2;
        internal ComboBox box_tV2;
        /// <summary>
        /// t_t2_Foreground and t_t2_Foreground1 are TextBlock elements; the word Foreground is only
        /// part of their names. Neither one has a handler.
        /// </summary>
        internal TextBlock t_t2_Foreground;
        /// <summary>
        /// SP_t_xpm1 and SP_t_xpm2 are StackPanels whose TextBlocks carry the 3 and 4 suffixes.
        /// None of those TextBlocks has a handler, so what they show comes from the markup or from
        /// code writing to Text.
        /// </summary>
        internal StackPanel SP_t_xpm1;
        internal TextBlock t_tCL3;
        internal TextBlock t_tRCD3;
        internal TextBlock t_tRas3;
        internal TextBlock t_tFAW3;
        internal TextBlock t_tRFC3;
        internal TextBlock t_tRRD3;
        internal TextBlock t_tRTP3;
        internal TextBlock t_tWR3;
        internal TextBlock t_tWTR3;
        internal TextBlock t_V3;
        internal StackPanel SP_t_xpm2;
        internal TextBlock t_tCL4;
        internal TextBlock t_tRCD4;
        internal TextBlock t_tRas4;
        internal TextBlock t_tFAW4;
        internal TextBlock t_tRFC4;
        internal TextBlock t_tRRD4;
        internal TextBlock t_tRTP4;
        internal TextBlock t_tWR4;
        internal TextBlock t_tWTR4;
        internal TextBlock t_V4;
        internal StackPanel SP_T_reference;
        internal StackPanel SP_t_Copy;
        internal TextBlock t_reference;
        internal TextBlock t_ratio;
        internal StackPanel SP_t_defult_Copy;
        internal StackPanel SP_t_custom_reference;
        /// <summary>
        /// Of these two boxes, only box_reference gets a SelectionChanged handler in ConnectLayout.
        /// A change to box_ratio runs nothing from this wiring.
        /// </summary>
        internal ComboBox box_reference;
        internal ComboBox box_ratio;
        internal TextBlock t_t2_Foreground1;
        internal StackPanel SP_setting_cpu;
        internal Grid Setting_CPU;
        /// <summary>
        /// The field named path has the type Path. C# tells them apart by case, so inside this
        /// class path means this element while Path still names the shape type.
        /// </summary>
        internal Path path;
        internal Image Image_Page_SystemMonitor_CPUGPUSetting_ic_gpu_setting_png_Copy2;
        internal TextBlock T_CPUSET;
        internal Grid Grid_save_reset_CPU;
        internal WrapPanel WP_save_reset_CPU;
        internal Button BTN_Reset_CPUOC;
        internal Button BTN_SAVE_CPUOC;
        internal ScrollViewer SV_CPUsetting;
        internal StackPanel SP_CPUsetList;
        internal StackPanel SP_ratioOverride;
        internal StackPanel SP_RATIO;
        internal Image Image_icon_overclock_png_Copy2;
        internal TextBlock t_ratio_override;
        internal StackPanel SP_ratio1;
        internal Grid grid_CPU_ratio1;
        /// <summary>
        /// The Rectangle numbers do not follow the row numbers. Rows 1 to 4 use
        /// R_sliderCPU_RatioINC1 to 4 and rows 5 to 8 use 12 to 15, while R_sliderCPU_RatioINC5 to
        /// 8 are declared in the cache ratio and power limit runs.
        /// </summary>
        internal Rectangle R_sliderCPU_RatioINC1;
        internal TextBlock T_ratioIncMin1;
        internal TextBlock T_ratioIncMax1;
        /// <summary>
        /// SL_ratio1 to SL_ratio8 are eight separate Slider fields, not an array. Anything applied
        /// to all of them, such as the handler wiring in ConnectLayout, has to name each slider in
        /// turn.
        /// </summary>
        internal Slider SL_ratio1;
        internal Grid G_T_CPU_RatioINC1;
        internal TextBlock T_CPU_RatioINC1;
        internal ComboBox comboBox_CPURatioMinc1;
        /// <summary>
        /// The unit TextBlocks after the ratio rows are named T_unit_x, T_unit_x_Copy,
        /// T_unit_x_Copy1 and T_unit_x_Copy2, then T_unit_x6 for row 5 and T_unit_x_Copy3 to
        /// T_unit_x_Copy5 for rows 6 to 8. The name does not give the row number.
        /// </summary>
        internal TextBlock T_unit_x;
        internal StackPanel SP_ratio2;
        internal Grid grid_CPU_ratio2;
        internal Rectangle R_sliderCPU_RatioINC2;
        internal TextBlock T_ratioIncMin2;
        internal TextBlock T_ratioIncMax2;
        internal Slider SL_ratio2;
        internal Grid G_T_CPU_RatioINC2;
        internal TextBlock T_CPU_RatioINC2;
        internal ComboBox comboBox_CPURatioMinc2;
        internal TextBlock T_unit_x_Copy;
        internal StackPanel SP_ratio3;
        internal Grid grid_CPU_ratio3;
        internal Rectangle R_sliderCPU_RatioINC3;
        internal TextBlock T_ratioIncMin3;
        internal TextBlock T_ratioIncMax3;
        internal Slider SL_ratio3;
        internal Grid G_T_CPU_RatioINC3;
        internal TextBlock T_CPU_RatioINC3;
        internal ComboBox comboBox_CPURatioMinc3;
        internal TextBlock T_unit_x_Copy1;
        internal StackPanel SP_ratio4;
        internal Grid grid_CPU_ratio4;
        internal Rectangle R_sliderCPU_RatioINC4;
        internal TextBlock T_ratioIncMin4;
        internal TextBlock T_ratioIncMax4;
        internal Slider SL_ratio4;
        internal Grid G_T_CPU_RatioINC4;
        internal TextBlock T_CPU_RatioINC4;
        internal ComboBox comboBox_CPURatioMinc4;
        internal TextBlock T_unit_x_Copy2;
        internal StackPanel SP_ratio5;
        internal Grid grid_CPU_ratio5;
        internal Rectangle R_sliderCPU_RatioINC12;
        internal TextBlock T_ratioIncMin5;
        internal TextBlock T_ratioIncMax5;
        internal Slider SL_ratio5;
        internal Grid G_T_CPU_RatioINC5;
        internal TextBlock T_CPU_RatioINC5;
        internal ComboBox comboBox_CPURatioMinc5;
        internal TextBlock T_unit_x6;
        internal StackPanel SP_ratio6;
        internal Grid grid_CPU_ratio6;
        internal Rectangle R_sliderCPU_RatioINC13;
        internal TextBlock T_ratioIncMin6;
        internal TextBlock T_ratioIncMax6;
        internal Slider SL_ratio6;
        internal Grid G_T_CPU_RatioINC6;
        internal TextBlock T_CPU_RatioINC6;
        internal ComboBox comboBox_CPURatioMinc6;
        internal TextBlock T_unit_x_Copy3;
        internal StackPanel SP_ratio7;
        internal Grid grid_CPU_ratio7;
        internal Rectangle R_sliderCPU_RatioINC14;
        internal TextBlock T_ratioIncMin7;
        internal TextBlock T_ratioIncMax7;
        internal Slider SL_ratio7;
        internal Grid G_T_CPU_RatioINC7;
        internal TextBlock T_CPU_RatioINC7;
        internal ComboBox comboBox_CPURatioMinc7;
        internal TextBlock T_unit_x_Copy4;
        internal StackPanel SP_ratio8;
        internal Grid grid_CPU_ratio8;
        internal Rectangle R_sliderCPU_RatioINC15;
        internal TextBlock T_ratioIncMin8;
        internal TextBlock T_ratioIncMax8;
        internal Slider SL_ratio8;
        internal Grid G_T_CPU_RatioINC8;
        internal TextBlock T_CPU_RatioINC8;
        internal ComboBox comboBox_CPURatioMinc8;
        internal TextBlock T_unit_x_Copy5;
        /// <summary>
        /// The cache ratio run has the same shape as a ratio row: a Rectangle, min and max
        /// TextBlocks, a Slider, a Grid with a TextBlock, a ComboBox and a unit TextBlock. Here
        /// those are R_sliderCPU_RatioINC5 through T_unit_x1.
        /// </summary>
        internal StackPanel SP_CacheRatio;
        internal StackPanel SP_CRATIO;
        internal Image Image_icon_overclock_png_Copy6;
        internal TextBlock t_ratio_override1;
        internal StackPanel SP_CacheRatio1;
        internal Grid grid_CPU_ca;
        internal Rectangle R_sliderCPU_RatioINC5;
        internal TextBlock T_CratioMin;
        internal TextBlock T_CratioMax;
        internal Slider SL_Cratio;
        internal Grid G_T_CPU_CRatioINC;
        internal TextBlock T_CPU_CRatioINC;
        internal ComboBox comboBox_CPUCRatioMinc;
        internal TextBlock T_unit_x1;
        /// <summary>
        /// Each power limit row follows the same pattern as a ratio row. T_unit_W, T_unit_W1 and
        /// T_unit_W2 are the unit TextBlocks of the three rows, with W1 in the time row. In each
        /// row only the slider and the box have handlers.
        /// </summary>
        internal StackPanel SP_powerlimitset;
        internal StackPanel SP_powerlimit_onoff;
        internal Image Image_icon_overclock_png_Copy;
        internal TextBlock t_powerlimit;
        internal StackPanel SP_powerlimit_1;
        internal Grid grid_CPU_PL1;
        internal Rectangle R_sliderCPU_RatioINC6;
        internal TextBlock T_PL1Min;
        internal TextBlock T_PL1Max;
        /// <summary>
        /// SL_powerlimit1, SL_powerlimitTime and SL_powerlimit2 are ordinary Sliders. The limits
        /// shown by T_PL1Min, T_PL1Max and the matching TextBlocks are not linked here to the
        /// sliders' Minimum and Maximum.
        /// </summary>
        internal Slider SL_powerlimit1;
        internal Grid G_T_CPU_PL1;
        internal TextBlock T_CPU_PL1;
        internal ComboBox comboBox_CPUPL1Minc;
        internal TextBlock T_unit_W;
        internal StackPanel SP_powerlimit_time;
        internal Grid grid_CPU_PLTime;
        internal Rectangle R_sliderCPU_RatioINC7;
        internal TextBlock T_PLTMin;
        internal TextBlock T_PLTMax;
        internal Slider SL_powerlimitTime;
        internal Grid G_T_CPU_PLT;
        internal TextBlock T_CPU_PLT;
        internal ComboBox comboBox_CPUPLTMinc;
        internal TextBlock T_unit_W1;
        internal StackPanel SP_powerlimit_2;
        internal Grid grid_CPU_PL2;
        internal Rectangle R_sliderCPU_RatioINC8;
        internal TextBlock T_PL2Min;
        internal TextBlock T_PL2Max;
        internal Slider SL_powerlimit2;
        internal Grid G_T_CPU_PL2;
        internal TextBlock T_CPU_PL2;
        internal ComboBox comboBox_CPUPL2Minc;
        internal TextBlock T_unit_W2;
        internal StackPanel SP_CPUVoltageSet;
        /// <summary>
        /// SP_CPUVoltge is spelled without the a in both the field and the lookup string. It must
        /// stay that way in the markup for the field to be filled.
        /// </summary>
        internal StackPanel SP_CPUVoltge;
        internal Image Image_icon_overclock_png_Copy3;
        internal TextBlock t_CPUVoltage;
        internal StackPanel SP_CPUVoltage_adaptive;
        /// <summary>
        /// BTN_CPUAdaptive and BTN_CPUOverride are RadioButtons despite the prefix. They are wired
        /// by Click only, so switching between them by setting IsChecked in code runs neither
        /// handler.
        /// </summary>
        internal RadioButton BTN_CPUAdaptive;
        internal StackPanel SP_CPUAdaptive;
        /// <summary>
        /// The voltage rows reuse names from the ratio rows, such as grid_CPU_ratio1_Copy3 and
        /// R_sliderCPU_RatioINC11_Copy1. A name containing ratio therefore does not place a field
        /// in the ratio run.
        /// </summary>
        internal Grid grid_CPU_ratio1_Copy3;
        internal Rectangle R_sliderCPU_VRINC_Copy1;
        /// <summary>
        /// CPUAdaptive_value is a Grid, not a TextBlock. The text of this row is held by
        /// T_CPUAdaptiveINC, T_CPUAdaptiveMin and T_CPUAdaptiveMax.
        /// </summary>
        internal Grid CPUAdaptive_value;
        internal Rectangle R_sliderCPU_RatioINC11_Copy1;
        internal TextBlock T_CPUAdaptiveMin;
        internal TextBlock T_CPUAdaptiveMax;
        /// <summary>
        /// SL_CPUAdaptive, SL_CPUoverride_override and SL_CPUoverrid_offset are subscribed
        /// unconditionally in ConnectLayout. A change to one of them runs its handler whichever
        /// voltage mode button is currently checked.
        /// </summary>
        internal Slider SL_CPUAdaptive;
        internal Grid G_T_CPUAdaptiveINC;
        internal TextBlock T_CPUAdaptiveINC;
        internal ComboBox comboBox_CPUAdaptive;
        internal TextBlock T_unit_x3;
        internal StackPanel SP_CPUVoltage_override;
        internal RadioButton BTN_CPUOverride;
        internal StackPanel SP_override_override;
        internal Grid grid_CPU_ratio1_Copy;
        internal Rectangle R_sliderCPU_VRINC_Copy2;
        /// <summary>
        /// Like CPUAdaptive_value, CPUoverride_override_value is a Grid. This row's TextBlock is
        /// T_CPUoverride_overrideNC, whose name ends in NC rather than INC.
        /// </summary>
        internal Grid CPUoverride_override_value;
        internal Rectangle R_sliderCPU_RatioINC11_Copy2;
        internal TextBlock T_CPUoverride_overrideMin;
        internal TextBlock T_CPUoverride_overrideMax;
        internal Slider SL_CPUoverride_override;
        internal Grid G_T_CPUoverride_overrideNC;
        internal TextBlock T_CPUoverride_overrideNC;
        internal ComboBox comboBox_CPUoverride_override;
        internal TextBlock T_unit_x4;
        internal Rectangle R_sliderCPU_RatioINC11_Copy;
        internal StackPanel SP_override_offset;
        internal Grid grid_CPU_ratio1_Copy1;
        internal Rectangle R_sliderCPU_VRINC_Copy3;
        /// <summary>
        /// From CPUoverrid_offset_value to comboBox_CPUoverrid_offset, the offset row is spelled
        /// without the final e of override. A search for override will not find those fields.
        /// </summary>
        internal Grid CPUoverrid_offset_value;
        internal Rectangle R_sliderCPU_RatioINC11;
        internal TextBlock T_CPUoverrid_offsetMin;
        internal TextBlock T_CPUoverrid_offsetMax;
        internal Slider SL_CPUoverrid_offset;
        internal Grid G_T_CPUoverrid_offsetINC;
        internal TextBlock T_CPUoverrid_offsetINC;
        internal ComboBox comboBox_CPUoverrid_offset;
        internal TextBlock T_unit_x5;
        internal Rectangle R_sliderCPU_RatioINC9;
        /// <summary>
        /// The VR run holds check_VRAuto and one slider and box pair, SL_VR and comboBox_CPUVRMinc.
        /// ConnectLayout gives the check box and the pair separate handlers and does nothing that
        /// enables or disables the pair when the box changes.
        /// </summary>
        internal StackPanel SP_VRset;
        internal StackPanel SP_VRlimit_onoff;
        internal Image Image_icon_overclock_png_Copy1;
        internal TextBlock t_VRlimit;
        /// <summary>
        /// check_VRAuto is wired to Click and Checked but not to Unchecked. Unchecking it from code
        /// therefore runs no handler, while a user uncheck still raises Click.
        /// </summary>
        internal CheckBox check_VRAuto;
        internal StackPanel SP_VR;
        internal Grid grid_CPUVRlimit;
        internal Rectangle R_sliderCPU_VRINC_Copy;
        internal Grid grid_VRlimit;
        internal Rectangle R_sliderCPU_VRINC;
        internal TextBlock T_CVRMin;
        internal TextBlock T_CVRMax;
        internal Slider SL_VR;
        internal Grid G_T_CPU_VRINC;
        internal TextBlock T_CPU_VRINC;
        internal ComboBox comboBox_CPUVRMinc;
        internal TextBlock T_unit_x2;
        /// <summary>
        /// Setting_PageBTN and SP_SetPageBTN are declared before the tab run. Each tab RadioButton
        /// has its own StackPanel field, SP_RBTN_FAN to SP_RBTN_GPU, declared just before it.
        /// </summary>
        internal Grid Setting_PageBTN;
        internal StackPanel SP_SetPageBTN;
        internal StackPanel SP_RBTN_FAN;
        /// <summary>
        /// The four settings tabs are wired only to Checked. Re-clicking the tab already shown
        /// raises nothing, and selecting a tab from code runs its handler as if the user had
        /// clicked it.
        /// </summary>
        internal RadioButton RBTN_FAN;
        internal StackPanel SP_RBTN_CPU;
        internal RadioButton RBTN_CPU;
        internal StackPanel SP_RBTN_MEM;
        internal RadioButton RBTN_MEM;
        internal StackPanel SP_RBTN_GPU;
        internal RadioButton RBTN_GPU;
        /// <summary>
        /// The status run holds TextBlocks, one Image and one ProgressBar. None of them gets a
        /// handler, so every value shown here is written from code through these fields.
        /// </summary>
        internal Grid info_status;
        internal TextBlock T_CPU_voltage_Value;
        /// <summary>
        /// image_cpu_voltage begins with a lower-case i, unlike the Image_ fields elsewhere. The
        /// lookup string matches that spelling.
        /// </summary>
        internal Image image_cpu_voltage;
        internal TextBlock T_CPU_voltage;
        internal TextBlock T_CPU_voltage_unit;
        /// <summary>
        /// T_RAM_Size_Value and T_RAM_Usage_Value are separate TextBlocks, and
        /// progressBar_RAM_Usage is a third element. Nothing here keeps the usage text and the
        /// bar's Value in step.
        /// </summary>
        internal TextBlock T_RAM_Size_Value;
        internal TextBlock T_RAM_Usage_Value;
        internal TextBlock T_RAM_Size;
        internal TextBlock T_RAM_Size_unit;
        internal TextBlock T_RAM_Size_Copy;
        internal TextBlock T_RAM_Size_unit_Copy;
        /// <summary>
        /// ProgressBar.Value is coerced into the range from Minimum to Maximum. With the default
        /// range of 0 to 100, assigning 130 leaves Value at 100 and assigning -5 leaves it at 0, so
        /// a figure outside the range is not shown as is.
        /// </summary>
        internal ProgressBar progressBar_RAM_Usage;
        /// <summary>
        /// UC_DialogBox is looked up last among the fields. Like the others, it is null if no
        /// element named "UC_DialogBox" of this exact type exists in the page's name scope.
        /// </summary>
        internal UserControl_DialogBox UC_DialogBox;

        /// <summary>
        /// Looks up a named element in this control's name scope and casts it with "as". A missing
        /// name and a wrong type both give null; neither throws here. Names registered inside a
        /// nested user control's own XAML sit in that control's scope and are not found by this
        /// call.
        /// </summary>
        private T Find<T>(string name) where T : class
        {
            // Because of the "as" cast, Find<TextBlock>("x") on an element named "x" that is a
            // Label returns null rather than throwing InvalidCastException.
            return FindName(name) as T;
        }

        /// <summary>
        /// Loads the page's layout (Page_system_monitor.xaml, markup without a class of its own),
        /// takes its names as this page's, and binds them with ConnectLayout.
        /// </summary>
        private void InitializeComponent()
        {
            FrameworkElement layout = (FrameworkElement)Application.LoadComponent(new System.Uri("/CC;component/Page_system_monitor.xaml", System.UriKind.Relative));
            NameScope.SetNameScope(this, NameScope.GetNameScope(layout));
            Content = layout;
            ConnectLayout();
        }

        /// <summary>
        /// Binds every field to its element by name, then attaches the event handlers. The XAML
        /// must already be loaded when this runs, because FindName only sees names registered while
        /// the markup was built. Every event subscription below dereferences a field, so the
        /// lookups have to come first. Calling this method twice subscribes every handler a second
        /// time, and each event would then run its handler twice.
        /// </summary>
        private void ConnectLayout()
        {
            // Assigned before any lookup so that code reached from the handlers can use
            // userControl. The handlers are attached only at the end of this method.
            userControl = this;
            // Each lookup string must match the element's x:Name exactly, including case. Renaming
            // an element in XAML without updating its string here leaves the field null, and that
            // null is found only when the field is first used.
            page_system_monitor = Find<Grid>("page_system_monitor");
            // Each lookup stands alone, and a null from one does not stop the next. The method
            // therefore reaches the subscriptions even when several fields came back null.
            bg_system_info_dgpu = Find<Rectangle>("bg_system_info_dgpu");
            bg_system_setting = Find<Rectangle>("bg_system_setting");
            bg_system_setting_tab = Find<Rectangle>("bg_system_setting_tab");
            bg_system_setting_tab_shadow = Find<Rectangle>("bg_system_setting_tab_shadow");
            info_temp_fan_gpu = Find<Grid>("info_temp_fan_gpu");
            system_temperature_layer1 = Find<Rectangle>("system_temperature_layer1");
            system_temperature_layer2 = Find<Rectangle>("system_temperature_layer2");
            Image_Page_SystemMonitor_system_gpu_temperature_layer3_png = Find<Image>("Image_Page_SystemMonitor_system_gpu_temperature_layer3_png");
            // Lookups of the same type can be swapped without any error. Passing T_80's string in
            // the T_100 line would still fill both fields with elements, just the wrong ones, and
            // nothing would report it.
            T_100 = Find<TextBlock>("T_100");
            T_80 = Find<TextBlock>("T_80");
            T_60 = Find<TextBlock>("T_60");
            T_40 = Find<TextBlock>("T_40");
            T_20 = Find<TextBlock>("T_20");
            T_0 = Find<TextBlock>("T_0");
            T_unit = Find<TextBlock>("T_unit");
            T_temp = Find<TextBlock>("T_temp");
            GPUTemp_needle_layer1 = Find<Rectangle>("GPUTemp_needle_layer1");
            GPUTemp_needle_layer2 = Find<Rectangle>("GPUTemp_needle_layer2");
            GPUTemp_value = Find<TextBlock>("GPUTemp_value");
            grid_GPUfan = Find<Grid>("grid_GPUfan");
            // Find<UserControl_FAN> also accepts an element whose type derives from
            // UserControl_FAN, because an as cast succeeds for subclasses. Only an unrelated type
            // gives null.
            UC_FAN_GPU = Find<UserControl_FAN>("UC_FAN_GPU");
            F_speed = Find<TextBlock>("F_speed");
            F_RPM = Find<TextBlock>("F_RPM");
            F_unit = Find<TextBlock>("F_unit");
            T_GPUFan_percent_value = Find<TextBlock>("T_GPUFan_percent_value");
            T_GPUFan_RPM_value = Find<TextBlock>("T_GPUFan_RPM_value");
            info_temp_fan_cpu = Find<Grid>("info_temp_fan_cpu");
            system_temperature_layer3 = Find<Rectangle>("system_temperature_layer3");
            system_temperature_layer4 = Find<Rectangle>("system_temperature_layer4");
            Image_Page_SystemMonitor_system_gpu_temperature_layer3_png1 = Find<Image>("Image_Page_SystemMonitor_system_gpu_temperature_layer3_png1");
            T_1 = Find<TextBlock>("T_1");
            T_2 = Find<TextBlock>("T_2");
            T_3 = Find<TextBlock>("T_3");
            T_4 = Find<TextBlock>("T_4");
            T_5 = Find<TextBlock>("T_5");
            T_6 = Find<TextBlock>("T_6");
            T_cpu_temp_value = Find<TextBlock>("T_cpu_temp_value");
            T_unit1 = Find<TextBlock>("T_unit1");
            T_temp1 = Find<TextBlock>("T_temp1");
            CPUTemp_needle_layer1 = Find<Rectangle>("CPUTemp_needle_layer1");
            CPUTemp_needle_layer2 = Find<Rectangle>("CPUTemp_needle_layer2");
            grid_CPUfan = Find<Grid>("grid_CPUfan");
            UC_FAN_CPU = Find<UserControl_FAN>("UC_FAN_CPU");
            F_speed2 = Find<TextBlock>("F_speed2");
            F_RPM2 = Find<TextBlock>("F_RPM2");
            F_unit2 = Find<TextBlock>("F_unit2");
            T_CPUFan_percent_value = Find<TextBlock>("T_CPUFan_percent_value");
            T_CPUFan_RPM_value = Find<TextBlock>("T_CPUFan_RPM_value");
            Info_Clock = Find<Grid>("Info_Clock");
            Image_Page_SystemMonitor_clock_clock_dotted_line_png = Find<Image>("Image_Page_SystemMonitor_clock_clock_dotted_line_png");
            GPU_VRAM_Clock_layer = Find<Grid>("GPU_VRAM_Clock_layer");
            R_mem5 = Find<Rectangle>("R_mem5");
            R_mem4 = Find<Rectangle>("R_mem4");
            R_mem3 = Find<Rectangle>("R_mem3");
            R_mem2 = Find<Rectangle>("R_mem2");
            R_mem1 = Find<Rectangle>("R_mem1");
            R_mem1_layer = Find<Rectangle>("R_mem1_layer");
            R_mem2_layer = Find<Rectangle>("R_mem2_layer");
            R_mem3_layer = Find<Rectangle>("R_mem3_layer");
            R_mem4_layer = Find<Rectangle>("R_mem4_layer");
            R_mem5_layer = Find<Rectangle>("R_mem5_layer");
            VRAMClock_Value = Find<TextBlock>("VRAMClock_Value");
            T_clock_1_Copy = Find<TextBlock>("T_clock_1_Copy");
            T_clock_1_Copy1 = Find<TextBlock>("T_clock_1_Copy1");
            T_clock_1_Copy2 = Find<TextBlock>("T_clock_1_Copy2");
            T_clock_1_Copy3 = Find<TextBlock>("T_clock_1_Copy3");
            T_clock_1_Copy4 = Find<TextBlock>("T_clock_1_Copy4");
            T_clock_1_Copy5 = Find<TextBlock>("T_clock_1_Copy5");
            T_clock_1_Copy6 = Find<TextBlock>("T_clock_1_Copy6");
            T_clock_1_Copy7 = Find<TextBlock>("T_clock_1_Copy7");
            T_clock_1_Copy8 = Find<TextBlock>("T_clock_1_Copy8");
            CPU_RAM_Clock_layer = Find<Grid>("CPU_RAM_Clock_layer");
            R_CPU_mem5 = Find<Rectangle>("R_CPU_mem5");
            R_CPU_mem4 = Find<Rectangle>("R_CPU_mem4");
            R_CPU_mem3 = Find<Rectangle>("R_CPU_mem3");
            R_CPU_mem2 = Find<Rectangle>("R_CPU_mem2");
            R_CPU_mem1 = Find<Rectangle>("R_CPU_mem1");
            R_CPUmem1_layer = Find<Rectangle>("R_CPUmem1_layer");
            R_CPUmem2_layer = Find<Rectangle>("R_CPUmem2_layer");
            R_CPUmem3_layer = Find<Rectangle>("R_CPUmem3_layer");
            R_CPUmem4_layer = Find<Rectangle>("R_CPUmem4_layer");
            R_CPUmem5_layer = Find<Rectangle>("R_CPUmem5_layer");
            RAMClock_Value = Find<TextBlock>("RAMClock_Value");
            T_clock_1_Copy9 = Find<TextBlock>("T_clock_1_Copy9");
            T_clock_1_Copy10 = Find<TextBlock>("T_clock_1_Copy10");
            T_clock_1_Copy11 = Find<TextBlock>("T_clock_1_Copy11");
            T_clock_1_Copy12 = Find<TextBlock>("T_clock_1_Copy12");
            T_clock_1_Copy13 = Find<TextBlock>("T_clock_1_Copy13");
            T_clock_1_Copy14 = Find<TextBlock>("T_clock_1_Copy14");
            T_clock_1_Copy15 = Find<TextBlock>("T_clock_1_Copy15");
            T_clock_1_Copy16 = Find<TextBlock>("T_clock_1_Copy16");
            T_clock_1_Copy17 = Find<TextBlock>("T_clock_1_Copy17");
            T_VRAM = Find<TextBlock>("T_VRAM");
            T_RAM = Find<TextBlock>("T_RAM");
            UC_GPUCoreClock = Find<UserControl_CoreClock>("UC_GPUCoreClock");
            info_Clock_GPU = Find<Grid>("info_Clock_GPU");
            info_GPU = Find<TextBlock>("info_GPU");
            GPU_Unit2 = Find<TextBlock>("GPU_Unit2");
            GPU_NAME_Value = Find<TextBlock>("GPU_NAME_Value");
            ic_gpu_name = Find<Image>("ic_gpu_name");
            T_GPU_BASE = Find<TextBlock>("T_GPU_BASE");
            GPU_Unit = Find<TextBlock>("GPU_Unit");
            T_Utilization = Find<TextBlock>("T_Utilization");
            T_GPU_BOOST = Find<TextBlock>("T_GPU_BOOST");
            GPU_Unit1 = Find<TextBlock>("GPU_Unit1");
            GPU_BASE_Value = Find<TextBlock>("GPU_BASE_Value");
            GPU_BOOST_Value = Find<TextBlock>("GPU_BOOST_Value");
            GPU_util_value = Find<TextBlock>("GPU_util_value");
            gpu_unilization_layer1 = Find<Rectangle>("gpu_unilization_layer1");
            gpu_unilization_layer3 = Find<Grid>("gpu_unilization_layer3");
            gpu_unilization_layer2 = Find<Rectangle>("gpu_unilization_layer2");
            Image_Page_SystemMonitor_clock_gpu_clock_layer3_png = Find<Image>("Image_Page_SystemMonitor_clock_gpu_clock_layer3_png");
            GPU_Core_Value2 = Find<TextBlock>("GPU_Core_Value2");
            GPU_Core_Value1 = Find<TextBlock>("GPU_Core_Value1");
            GPU_Core_Value = Find<TextBlock>("GPU_Core_Value");
            // RBTN_GPU1 is the first field that is subscribed below. A null here makes the very
            // first subscription throw, so the page ends up with no handlers at all.
            RBTN_GPU1 = Find<RadioButton>("RBTN_GPU1");
            RBTN_GPU2 = Find<RadioButton>("RBTN_GPU2");
            UC_CPUCoreClock = Find<UserControl_CoreClock>("UC_CPUCoreClock");
            info_Clock_CPU = Find<Grid>("info_Clock_CPU");
            info_CPU = Find<TextBlock>("info_CPU");
            CPU_Unit3 = Find<TextBlock>("CPU_Unit3");
            CPU_NAME_Value = Find<TextBlock>("CPU_NAME_Value");
            ic_gpu_name1 = Find<Image>("ic_gpu_name1");
            T_CPU_TurboMin = Find<TextBlock>("T_CPU_TurboMin");
            CPU_Unit4 = Find<TextBlock>("CPU_Unit4");
            T_CPU_util = Find<TextBlock>("T_CPU_util");
            T_CPU_TurboMax = Find<TextBlock>("T_CPU_TurboMax");
            CPU_Unit5 = Find<TextBlock>("CPU_Unit5");
            CPU_TurboMin_Value = Find<TextBlock>("CPU_TurboMin_Value");
            CPU_TurboMax_Value = Find<TextBlock>("CPU_TurboMax_Value");
            CPU_util_value = Find<TextBlock>("CPU_util_value");
            cpu_unilization_layer1 = Find<Rectangle>("cpu_unilization_layer1");
            cpu_unilization_layer3 = Find<Grid>("cpu_unilization_layer3");
            cpu_unilization_layer2 = Find<Rectangle>("cpu_unilization_layer2");
            Image_Page_SystemMonitor_clock_gpu_clock_layer3_png1 = Find<Image>("Image_Page_SystemMonitor_clock_gpu_clock_layer3_png1");
            CPU_Core_Value2 = Find<TextBlock>("CPU_Core_Value2");
            CPU_Core_Value1 = Find<TextBlock>("CPU_Core_Value1");
            CPU_Core_Value = Find<TextBlock>("CPU_Core_Value");
            Setting = Find<Grid>("Setting");
            Setting_GPU = Find<Grid>("Setting_GPU");
            Image_Page_SystemMonitor_CPUGPUSetting_ic_gpu_setting_png = Find<Image>("Image_Page_SystemMonitor_CPUGPUSetting_ic_gpu_setting_png");
            T_GPUSET = Find<TextBlock>("T_GPUSET");
            SP_GPUOC = Find<StackPanel>("SP_GPUOC");
            SP_G0 = Find<StackPanel>("SP_G0");
            SP_G1 = Find<StackPanel>("SP_G1");
            G_GPUOC1 = Find<Grid>("G_GPUOC1");
            grid_GPU_Core_inc = Find<Grid>("grid_GPU_Core_inc");
            Image_Page_SystemMonitor_CPUGPUSetting_icon_core_increment_png = Find<Image>("Image_Page_SystemMonitor_CPUGPUSetting_icon_core_increment_png");
            R_sliderGPU_CoreINC = Find<Rectangle>("R_sliderGPU_CoreINC");
            T_CoreIncMin = Find<TextBlock>("T_CoreIncMin");
            T_CoreIncMax = Find<TextBlock>("T_CoreIncMax");
            // If the markup sets a Value on this slider, its ValueChanged fired during
            // LoadComponent, before any handler was attached. The handler first runs on the next
            // change, so the starting value has to be read from Value directly.
            slider_CoreInc = Find<Slider>("slider_CoreInc");
            G_T_GPU_CoreINC = Find<Grid>("G_T_GPU_CoreINC");
            T_GPU_CoreINC = Find<TextBlock>("T_GPU_CoreINC");
            comboBox_GPUMinc = Find<ComboBox>("comboBox_GPUMinc");
            grid_GPU_MEM_inc = Find<Grid>("grid_GPU_MEM_inc");
            Image_Page_SystemMonitor_CPUGPUSetting_icon_memory_increment_png = Find<Image>("Image_Page_SystemMonitor_CPUGPUSetting_icon_memory_increment_png");
            R_sliderGPU_CoreINC1 = Find<Rectangle>("R_sliderGPU_CoreINC1");
            T_MEMIncMin = Find<TextBlock>("T_MEMIncMin");
            T_MEMIncMax = Find<TextBlock>("T_MEMIncMax");
            slider_VRAMInc = Find<Slider>("slider_VRAMInc");
            G_T_GPU_MemINC = Find<Grid>("G_T_GPU_MemINC");
            T_GPU_MemINC = Find<TextBlock>("T_GPU_MemINC");
            comboBox_VRAMinc = Find<ComboBox>("comboBox_VRAMinc");
            Image_Page_SystemMonitor_CPUGPUSetting_btn_gpu1_nomal_png = Find<Image>("Image_Page_SystemMonitor_CPUGPUSetting_btn_gpu1_nomal_png");
            SP_G2 = Find<StackPanel>("SP_G2");
            G_GPUOC2 = Find<Grid>("G_GPUOC2");
            GPUOC2_line = Find<Path>("GPUOC2_line");
            grid_GPU_Core_inc1 = Find<Grid>("grid_GPU_Core_inc1");
            Image_Page_SystemMonitor_CPUGPUSetting_icon_core_increment_png1 = Find<Image>("Image_Page_SystemMonitor_CPUGPUSetting_icon_core_increment_png1");
            R_sliderGPU_CoreINC2 = Find<Rectangle>("R_sliderGPU_CoreINC2");
            T_CoreIncMin1 = Find<TextBlock>("T_CoreIncMin1");
            T_CoreIncMax1 = Find<TextBlock>("T_CoreIncMax1");
            slider_CoreInc1 = Find<Slider>("slider_CoreInc1");
            G_T_GPU_CoreINC1 = Find<Grid>("G_T_GPU_CoreINC1");
            T_GPU_CoreINC1 = Find<TextBlock>("T_GPU_CoreINC1");
            comboBox_GPUMinc1 = Find<ComboBox>("comboBox_GPUMinc1");
            grid_GPU_MEM_inc1 = Find<Grid>("grid_GPU_MEM_inc1");
            Image_Page_SystemMonitor_CPUGPUSetting_icon_memory_increment_png1 = Find<Image>("Image_Page_SystemMonitor_CPUGPUSetting_icon_memory_increment_png1");
            R_sliderGPU_CoreINC3 = Find<Rectangle>("R_sliderGPU_CoreINC3");
            T_MEMIncMin1 = Find<TextBlock>("T_MEMIncMin1");
            T_MEMIncMax1 = Find<TextBlock>("T_MEMIncMax1");
            slider_VRAMInc1 = Find<Slider>("slider_VRAMInc1");
            G_T_GPU_MemINC1 = Find<Grid>("G_T_GPU_MemINC1");
            T_GPU_MemINC1 = Find<TextBlock>("T_GPU_MemINC1");
            comboBox_VRAMinc1 = Find<ComboBox>("comboBox_VRAMinc1");
            Image_Page_SystemMonitor_CPUGPUSetting_btn_gpu1_nomal_png1 = Find<Image>("Image_Page_SystemMonitor_CPUGPUSetting_btn_gpu1_nomal_png1");
            Grid_save_reset_GPU = Find<Grid>("Grid_save_reset_GPU");
            WP_save_reset_GPU = Find<WrapPanel>("WP_save_reset_GPU");
            BTN_Reset_GPUOC = Find<Button>("BTN_Reset_GPUOC");
            BTN_SAVE_GPUOC = Find<Button>("BTN_SAVE_GPUOC");
            Setting_FAN = Find<Grid>("Setting_FAN");
            Grid_save_reset_fan = Find<Grid>("Grid_save_reset_fan");
            WP_save_reset_fan = Find<WrapPanel>("WP_save_reset_fan");
            BTN_Reset_Fan = Find<Button>("BTN_Reset_Fan");
            BTN_SAVE_Fan = Find<Button>("BTN_SAVE_Fan");
            Image_Page_SystemMonitor_CPUGPUSetting_ic_gpu_setting_png_Copy = Find<Image>("Image_Page_SystemMonitor_CPUGPUSetting_ic_gpu_setting_png_Copy");
            T_FANSET = Find<TextBlock>("T_FANSET");
            grid_fan_auto = Find<Grid>("grid_fan_auto");
            path2 = Find<Path>("path2");
            R_slider_fan_auto_offset = Find<Rectangle>("R_slider_fan_auto_offset");
            T_FanAuto_ = Find<TextBlock>("T_FanAuto_");
            T_FanAutoOffset = Find<TextBlock>("T_FanAutoOffset");
            T_FanAutoMin = Find<TextBlock>("T_FanAutoMin");
            T_FanAutoMax = Find<TextBlock>("T_FanAutoMax");
            slider_FAN_AutoOffset = Find<Slider>("slider_FAN_AutoOffset");
            comboBox_FanAutoOffset = Find<ComboBox>("comboBox_FanAutoOffset");
            grid_fan_custom = Find<Grid>("grid_fan_custom");
            path1 = Find<Path>("path1");
            SP_customFan3 = Find<StackPanel>("SP_customFan3");
            SP_FanTable_GPU2 = Find<StackPanel>("SP_FanTable_GPU2");
            UC_FanTable_GPU2 = Find<UserControl_FanTable2>("UC_FanTable_GPU2");
            SP_customFan2 = Find<StackPanel>("SP_customFan2");
            SP_FanTable_GPU1 = Find<StackPanel>("SP_FanTable_GPU1");
            UC_FanTable_GPU1 = Find<UserControl_FanTable2>("UC_FanTable_GPU1");
            SP_customFan1 = Find<StackPanel>("SP_customFan1");
            SP_FanTable_CPU = Find<StackPanel>("SP_FanTable_CPU");
            UC_FanTable_CPU = Find<UserControl_FanTable2>("UC_FanTable_CPU");
            RB_customFanCPU = Find<RadioButton>("RB_customFanCPU");
            RB_customFanGPU1 = Find<RadioButton>("RB_customFanGPU1");
            RB_customFanGPU2 = Find<RadioButton>("RB_customFanGPU2");
            RB_FAN_auto = Find<RadioButton>("RB_FAN_auto");
            RB_FAN_max = Find<RadioButton>("RB_FAN_max");
            RB_FAN_custom = Find<RadioButton>("RB_FAN_custom");
            RB_FAN_Maxq = Find<RadioButton>("RB_FAN_Maxq");
            Setting_MEM = Find<Grid>("Setting_MEM");
            path_Copy = Find<Path>("path_Copy");
            Image_Page_SystemMonitor_CPUGPUSetting_ic_gpu_setting_png_Copy1 = Find<Image>("Image_Page_SystemMonitor_CPUGPUSetting_ic_gpu_setting_png_Copy1");
            T_MEMSET = Find<TextBlock>("T_MEMSET");
            Grid_save_reset_GPU_Copy1 = Find<Grid>("Grid_save_reset_GPU_Copy1");
            WP_save_reset_GPU2 = Find<WrapPanel>("WP_save_reset_GPU2");
            BTN_Reset_MemoryOC = Find<Button>("BTN_Reset_MemoryOC");
            BTN_SAVE_MemoryOC = Find<Button>("BTN_SAVE_MemoryOC");
            SP_P_Copy = Find<StackPanel>("SP_P_Copy");
            SP_P = Find<StackPanel>("SP_P");
            t_DIMMprofile = Find<TextBlock>("t_DIMMprofile");
            RB_MEM_Default = Find<RadioButton>("RB_MEM_Default");
            RB_MEM_Custom = Find<RadioButton>("RB_MEM_Custom");
            RB_MEM_XMP1 = Find<RadioButton>("RB_MEM_XMP1");
            RB_MEM_XMP2 = Find<RadioButton>("RB_MEM_XMP2");
            SV_MemorySetting = Find<ScrollViewer>("SV_MemorySetting");
            SP_T = Find<StackPanel>("SP_T");
            SP_t_value = Find<StackPanel>("SP_t_value");
            SP_t = Find<StackPanel>("SP_t");
            t_tCL2 = Find<TextBlock>("t_tCL2");
            t_tRCD = Find<TextBlock>("t_tRCD");
            t_tRas = Find<TextBlock>("t_tRas");
            t_tFAW = Find<TextBlock>("t_tFAW");
            t_tRFC = Find<TextBlock>("t_tRFC");
            t_tRRD = Find<TextBlock>("t_tRRD");
            t_tRTP = Find<TextBlock>("t_tRTP");
            t_tWR = Find<TextBlock>("t_tWR");
            t_tWTR = Find<TextBlock>("t_tWTR");
            t_v = Find<TextBlock>("t_v");
            SP_t_defult = Find<StackPanel>("SP_t_defult");
            t_tCL1 = Find<TextBlock>("t_tCL1");
            t_tRCD1 = Find<TextBlock>("t_tRCD1");
            t_tRas1 = Find<TextBlock>("t_tRas1");
            t_tFAW1 = Find<TextBlock>("t_tFAW1");
            t_tRFC1 = Find<TextBlock>("t_tRFC1");
            t_tRRD1 = Find<TextBlock>("t_tRRD1");
            t_tRTP1 = Find<TextBlock>("t_tRTP1");
            t_tWR1 = Find<TextBlock>("t_tWR1");
            t_tWTR1 = Find<TextBlock>("t_tWTR1");
            t_V1 = Find<TextBlock>("t_V1");
            t_tCL = Find<TextBlock>("t_tCL");
            SP_t_custom = Find<StackPanel>("SP_t_custom");
            box_tCL2 = Find<ComboBox>("box_tCL2");
            box_tRCD2 = Find<ComboBox>("box_tRCD2");
            box_tRas2 = Find<ComboBox>("box_tRas2");
            box_tFAW2 = Find<ComboBox>("box_tFAW2");
            box_tRFC2 = Find<ComboBox>("box_tRFC2");
            box_tRRD2 = Find<ComboBox>("box_tRRD2");
            box_tRTP2 = Find<ComboBox>("box_tRTP2");
            box_tWR2 = Find<ComboBox>("box_tWR2");
            box_tWTR2 = Find<ComboBox>("box_tWTR2");
            box_tV2 = Find<ComboBox>("box_tV2");
            t_t2_Foreground = Find<TextBlock>("t_t2_Foreground");
            SP_t_xpm1 = Find<StackPanel>("SP_t_xpm1");
            t_tCL3 = Find<TextBlock>("t_tCL3");
            t_tRCD3 = Find<TextBlock>("t_tRCD3");
            t_tRas3 = Find<TextBlock>("t_tRas3");
            t_tFAW3 = Find<TextBlock>("t_tFAW3");
            t_tRFC3 = Find<TextBlock>("t_tRFC3");
            t_tRRD3 = Find<TextBlock>("t_tRRD3");
            t_tRTP3 = Find<TextBlock>("t_tRTP3");
            t_tWR3 = Find<TextBlock>("t_tWR3");
            t_tWTR3 = Find<TextBlock>("t_tWTR3");
            t_V3 = Find<TextBlock>("t_V3");
            SP_t_xpm2 = Find<StackPanel>("SP_t_xpm2");
            t_tCL4 = Find<TextBlock>("t_tCL4");
            t_tRCD4 = Find<TextBlock>("t_tRCD4");
            t_tRas4 = Find<TextBlock>("t_tRas4");
            t_tFAW4 = Find<TextBlock>("t_tFAW4");
            t_tRFC4 = Find<TextBlock>("t_tRFC4");
            t_tRRD4 = Find<TextBlock>("t_tRRD4");
            t_tRTP4 = Find<TextBlock>("t_tRTP4");
            t_tWR4 = Find<TextBlock>("t_tWR4");
            t_tWTR4 = Find<TextBlock>("t_tWTR4");
            t_V4 = Find<TextBlock>("t_V4");
            SP_T_reference = Find<StackPanel>("SP_T_reference");
            SP_t_Copy = Find<StackPanel>("SP_t_Copy");
            t_reference = Find<TextBlock>("t_reference");
            t_ratio = Find<TextBlock>("t_ratio");
            SP_t_defult_Copy = Find<StackPanel>("SP_t_defult_Copy");
            SP_t_custom_reference = Find<StackPanel>("SP_t_custom_reference");
            box_reference = Find<ComboBox>("box_reference");
            box_ratio = Find<ComboBox>("box_ratio");
            t_t2_Foreground1 = Find<TextBlock>("t_t2_Foreground1");
            SP_setting_cpu = Find<StackPanel>("SP_setting_cpu");
            Setting_CPU = Find<Grid>("Setting_CPU");
            path = Find<Path>("path");
            Image_Page_SystemMonitor_CPUGPUSetting_ic_gpu_setting_png_Copy2 = Find<Image>("Image_Page_SystemMonitor_CPUGPUSetting_ic_gpu_setting_png_Copy2");
            T_CPUSET = Find<TextBlock>("T_CPUSET");
            Grid_save_reset_CPU = Find<Grid>("Grid_save_reset_CPU");
            WP_save_reset_CPU = Find<WrapPanel>("WP_save_reset_CPU");
            BTN_Reset_CPUOC = Find<Button>("BTN_Reset_CPUOC");
            BTN_SAVE_CPUOC = Find<Button>("BTN_SAVE_CPUOC");
            SV_CPUsetting = Find<ScrollViewer>("SV_CPUsetting");
            SP_CPUsetList = Find<StackPanel>("SP_CPUsetList");
            SP_ratioOverride = Find<StackPanel>("SP_ratioOverride");
            SP_RATIO = Find<StackPanel>("SP_RATIO");
            Image_icon_overclock_png_Copy2 = Find<Image>("Image_icon_overclock_png_Copy2");
            t_ratio_override = Find<TextBlock>("t_ratio_override");
            SP_ratio1 = Find<StackPanel>("SP_ratio1");
            grid_CPU_ratio1 = Find<Grid>("grid_CPU_ratio1");
            R_sliderCPU_RatioINC1 = Find<Rectangle>("R_sliderCPU_RatioINC1");
            T_ratioIncMin1 = Find<TextBlock>("T_ratioIncMin1");
            T_ratioIncMax1 = Find<TextBlock>("T_ratioIncMax1");
            SL_ratio1 = Find<Slider>("SL_ratio1");
            G_T_CPU_RatioINC1 = Find<Grid>("G_T_CPU_RatioINC1");
            T_CPU_RatioINC1 = Find<TextBlock>("T_CPU_RatioINC1");
            comboBox_CPURatioMinc1 = Find<ComboBox>("comboBox_CPURatioMinc1");
            T_unit_x = Find<TextBlock>("T_unit_x");
            SP_ratio2 = Find<StackPanel>("SP_ratio2");
            grid_CPU_ratio2 = Find<Grid>("grid_CPU_ratio2");
            R_sliderCPU_RatioINC2 = Find<Rectangle>("R_sliderCPU_RatioINC2");
            T_ratioIncMin2 = Find<TextBlock>("T_ratioIncMin2");
            T_ratioIncMax2 = Find<TextBlock>("T_ratioIncMax2");
            SL_ratio2 = Find<Slider>("SL_ratio2");
            G_T_CPU_RatioINC2 = Find<Grid>("G_T_CPU_RatioINC2");
            T_CPU_RatioINC2 = Find<TextBlock>("T_CPU_RatioINC2");
            comboBox_CPURatioMinc2 = Find<ComboBox>("comboBox_CPURatioMinc2");
            T_unit_x_Copy = Find<TextBlock>("T_unit_x_Copy");
            SP_ratio3 = Find<StackPanel>("SP_ratio3");
            grid_CPU_ratio3 = Find<Grid>("grid_CPU_ratio3");
            R_sliderCPU_RatioINC3 = Find<Rectangle>("R_sliderCPU_RatioINC3");
            T_ratioIncMin3 = Find<TextBlock>("T_ratioIncMin3");
            T_ratioIncMax3 = Find<TextBlock>("T_ratioIncMax3");
            SL_ratio3 = Find<Slider>("SL_ratio3");
            G_T_CPU_RatioINC3 = Find<Grid>("G_T_CPU_RatioINC3");
            T_CPU_RatioINC3 = Find<TextBlock>("T_CPU_RatioINC3");
            comboBox_CPURatioMinc3 = Find<ComboBox>("comboBox_CPURatioMinc3");
            T_unit_x_Copy1 = Find<TextBlock>("T_unit_x_Copy1");
            SP_ratio4 = Find<StackPanel>("SP_ratio4");
            grid_CPU_ratio4 = Find<Grid>("grid_CPU_ratio4");
            R_sliderCPU_RatioINC4 = Find<Rectangle>("R_sliderCPU_RatioINC4");
            T_ratioIncMin4 = Find<TextBlock>("T_ratioIncMin4");
            T_ratioIncMax4 = Find<TextBlock>("T_ratioIncMax4");
            SL_ratio4 = Find<Slider>("SL_ratio4");
            G_T_CPU_RatioINC4 = Find<Grid>("G_T_CPU_RatioINC4");
            T_CPU_RatioINC4 = Find<TextBlock>("T_CPU_RatioINC4");
            comboBox_CPURatioMinc4 = Find<ComboBox>("comboBox_CPURatioMinc4");
            T_unit_x_Copy2 = Find<TextBlock>("T_unit_x_Copy2");
            SP_ratio5 = Find<StackPanel>("SP_ratio5");
            grid_CPU_ratio5 = Find<Grid>("grid_CPU_ratio5");
            R_sliderCPU_RatioINC12 = Find<Rectangle>("R_sliderCPU_RatioINC12");
            T_ratioIncMin5 = Find<TextBlock>("T_ratioIncMin5");
            T_ratioIncMax5 = Find<TextBlock>("T_ratioIncMax5");
            SL_ratio5 = Find<Slider>("SL_ratio5");
            G_T_CPU_RatioINC5 = Find<Grid>("G_T_CPU_RatioINC5");
            T_CPU_RatioINC5 = Find<TextBlock>("T_CPU_RatioINC5");
            comboBox_CPURatioMinc5 = Find<ComboBox>("comboBox_CPURatioMinc5");
            T_unit_x6 = Find<TextBlock>("T_unit_x6");
            SP_ratio6 = Find<StackPanel>("SP_ratio6");
            grid_CPU_ratio6 = Find<Grid>("grid_CPU_ratio6");
            R_sliderCPU_RatioINC13 = Find<Rectangle>("R_sliderCPU_RatioINC13");
            T_ratioIncMin6 = Find<TextBlock>("T_ratioIncMin6");
            T_ratioIncMax6 = Find<TextBlock>("T_ratioIncMax6");
            SL_ratio6 = Find<Slider>("SL_ratio6");
            G_T_CPU_RatioINC6 = Find<Grid>("G_T_CPU_RatioINC6");
            T_CPU_RatioINC6 = Find<TextBlock>("T_CPU_RatioINC6");
            comboBox_CPURatioMinc6 = Find<ComboBox>("comboBox_CPURatioMinc6");
            T_unit_x_Copy3 = Find<TextBlock>("T_unit_x_Copy3");
            SP_ratio7 = Find<StackPanel>("SP_ratio7");
            grid_CPU_ratio7 = Find<Grid>("grid_CPU_ratio7");
            R_sliderCPU_RatioINC14 = Find<Rectangle>("R_sliderCPU_RatioINC14");
            T_ratioIncMin7 = Find<TextBlock>("T_ratioIncMin7");
            T_ratioIncMax7 = Find<TextBlock>("T_ratioIncMax7");
            SL_ratio7 = Find<Slider>("SL_ratio7");
            G_T_CPU_RatioINC7 = Find<Grid>("G_T_CPU_RatioINC7");
            T_CPU_RatioINC7 = Find<TextBlock>("T_CPU_RatioINC7");
            comboBox_CPURatioMinc7 = Find<ComboBox>("comboBox_CPURatioMinc7");
            T_unit_x_Copy4 = Find<TextBlock>("T_unit_x_Copy4");
            SP_ratio8 = Find<StackPanel>("SP_ratio8");
            grid_CPU_ratio8 = Find<Grid>("grid_CPU_ratio8");
            R_sliderCPU_RatioINC15 = Find<Rectangle>("R_sliderCPU_RatioINC15");
            T_ratioIncMin8 = Find<TextBlock>("T_ratioIncMin8");
            T_ratioIncMax8 = Find<TextBlock>("T_ratioIncMax8");
            SL_ratio8 = Find<Slider>("SL_ratio8");
            G_T_CPU_RatioINC8 = Find<Grid>("G_T_CPU_RatioINC8");
            T_CPU_RatioINC8 = Find<TextBlock>("T_CPU_RatioINC8");
            comboBox_CPURatioMinc8 = Find<ComboBox>("comboBox_CPURatioMinc8");
            T_unit_x_Copy5 = Find<TextBlock>("T_unit_x_Copy5");
            SP_CacheRatio = Find<StackPanel>("SP_CacheRatio");
            SP_CRATIO = Find<StackPanel>("SP_CRATIO");
            Image_icon_overclock_png_Copy6 = Find<Image>("Image_icon_overclock_png_Copy6");
            t_ratio_override1 = Find<TextBlock>("t_ratio_override1");
            SP_CacheRatio1 = Find<StackPanel>("SP_CacheRatio1");
            grid_CPU_ca = Find<Grid>("grid_CPU_ca");
            R_sliderCPU_RatioINC5 = Find<Rectangle>("R_sliderCPU_RatioINC5");
            T_CratioMin = Find<TextBlock>("T_CratioMin");
            T_CratioMax = Find<TextBlock>("T_CratioMax");
            SL_Cratio = Find<Slider>("SL_Cratio");
            G_T_CPU_CRatioINC = Find<Grid>("G_T_CPU_CRatioINC");
            T_CPU_CRatioINC = Find<TextBlock>("T_CPU_CRatioINC");
            comboBox_CPUCRatioMinc = Find<ComboBox>("comboBox_CPUCRatioMinc");
            T_unit_x1 = Find<TextBlock>("T_unit_x1");
            SP_powerlimitset = Find<StackPanel>("SP_powerlimitset");
            SP_powerlimit_onoff = Find<StackPanel>("SP_powerlimit_onoff");
            Image_icon_overclock_png_Copy = Find<Image>("Image_icon_overclock_png_Copy");
            t_powerlimit = Find<TextBlock>("t_powerlimit");
            SP_powerlimit_1 = Find<StackPanel>("SP_powerlimit_1");
            grid_CPU_PL1 = Find<Grid>("grid_CPU_PL1");
            R_sliderCPU_RatioINC6 = Find<Rectangle>("R_sliderCPU_RatioINC6");
            T_PL1Min = Find<TextBlock>("T_PL1Min");
            T_PL1Max = Find<TextBlock>("T_PL1Max");
            SL_powerlimit1 = Find<Slider>("SL_powerlimit1");
            G_T_CPU_PL1 = Find<Grid>("G_T_CPU_PL1");
            T_CPU_PL1 = Find<TextBlock>("T_CPU_PL1");
            comboBox_CPUPL1Minc = Find<ComboBox>("comboBox_CPUPL1Minc");
            T_unit_W = Find<TextBlock>("T_unit_W");
            SP_powerlimit_time = Find<StackPanel>("SP_powerlimit_time");
            grid_CPU_PLTime = Find<Grid>("grid_CPU_PLTime");
            R_sliderCPU_RatioINC7 = Find<Rectangle>("R_sliderCPU_RatioINC7");
            T_PLTMin = Find<TextBlock>("T_PLTMin");
            T_PLTMax = Find<TextBlock>("T_PLTMax");
            SL_powerlimitTime = Find<Slider>("SL_powerlimitTime");
            G_T_CPU_PLT = Find<Grid>("G_T_CPU_PLT");
            T_CPU_PLT = Find<TextBlock>("T_CPU_PLT");
            comboBox_CPUPLTMinc = Find<ComboBox>("comboBox_CPUPLTMinc");
            T_unit_W1 = Find<TextBlock>("T_unit_W1");
            SP_powerlimit_2 = Find<StackPanel>("SP_powerlimit_2");
            grid_CPU_PL2 = Find<Grid>("grid_CPU_PL2");
            R_sliderCPU_RatioINC8 = Find<Rectangle>("R_sliderCPU_RatioINC8");
            T_PL2Min = Find<TextBlock>("T_PL2Min");
            T_PL2Max = Find<TextBlock>("T_PL2Max");
            SL_powerlimit2 = Find<Slider>("SL_powerlimit2");
            G_T_CPU_PL2 = Find<Grid>("G_T_CPU_PL2");
            T_CPU_PL2 = Find<TextBlock>("T_CPU_PL2");
            comboBox_CPUPL2Minc = Find<ComboBox>("comboBox_CPUPL2Minc");
            T_unit_W2 = Find<TextBlock>("T_unit_W2");
            SP_CPUVoltageSet = Find<StackPanel>("SP_CPUVoltageSet");
            SP_CPUVoltge = Find<StackPanel>("SP_CPUVoltge");
            Image_icon_overclock_png_Copy3 = Find<Image>("Image_icon_overclock_png_Copy3");
            t_CPUVoltage = Find<TextBlock>("t_CPUVoltage");
            SP_CPUVoltage_adaptive = Find<StackPanel>("SP_CPUVoltage_adaptive");
            BTN_CPUAdaptive = Find<RadioButton>("BTN_CPUAdaptive");
            SP_CPUAdaptive = Find<StackPanel>("SP_CPUAdaptive");
            grid_CPU_ratio1_Copy3 = Find<Grid>("grid_CPU_ratio1_Copy3");
            R_sliderCPU_VRINC_Copy1 = Find<Rectangle>("R_sliderCPU_VRINC_Copy1");
            CPUAdaptive_value = Find<Grid>("CPUAdaptive_value");
            R_sliderCPU_RatioINC11_Copy1 = Find<Rectangle>("R_sliderCPU_RatioINC11_Copy1");
            T_CPUAdaptiveMin = Find<TextBlock>("T_CPUAdaptiveMin");
            T_CPUAdaptiveMax = Find<TextBlock>("T_CPUAdaptiveMax");
            SL_CPUAdaptive = Find<Slider>("SL_CPUAdaptive");
            G_T_CPUAdaptiveINC = Find<Grid>("G_T_CPUAdaptiveINC");
            T_CPUAdaptiveINC = Find<TextBlock>("T_CPUAdaptiveINC");
            comboBox_CPUAdaptive = Find<ComboBox>("comboBox_CPUAdaptive");
            T_unit_x3 = Find<TextBlock>("T_unit_x3");
            SP_CPUVoltage_override = Find<StackPanel>("SP_CPUVoltage_override");
            BTN_CPUOverride = Find<RadioButton>("BTN_CPUOverride");
            SP_override_override = Find<StackPanel>("SP_override_override");
            grid_CPU_ratio1_Copy = Find<Grid>("grid_CPU_ratio1_Copy");
            R_sliderCPU_VRINC_Copy2 = Find<Rectangle>("R_sliderCPU_VRINC_Copy2");
            CPUoverride_override_value = Find<Grid>("CPUoverride_override_value");
            R_sliderCPU_RatioINC11_Copy2 = Find<Rectangle>("R_sliderCPU_RatioINC11_Copy2");
            T_CPUoverride_overrideMin = Find<TextBlock>("T_CPUoverride_overrideMin");
            T_CPUoverride_overrideMax = Find<TextBlock>("T_CPUoverride_overrideMax");
            SL_CPUoverride_override = Find<Slider>("SL_CPUoverride_override");
            G_T_CPUoverride_overrideNC = Find<Grid>("G_T_CPUoverride_overrideNC");
            T_CPUoverride_overrideNC = Find<TextBlock>("T_CPUoverride_overrideNC");
            comboBox_CPUoverride_override = Find<ComboBox>("comboBox_CPUoverride_override");
            T_unit_x4 = Find<TextBlock>("T_unit_x4");
            R_sliderCPU_RatioINC11_Copy = Find<Rectangle>("R_sliderCPU_RatioINC11_Copy");
            SP_override_offset = Find<StackPanel>("SP_override_offset");
            grid_CPU_ratio1_Copy1 = Find<Grid>("grid_CPU_ratio1_Copy1");
            R_sliderCPU_VRINC_Copy3 = Find<Rectangle>("R_sliderCPU_VRINC_Copy3");
            CPUoverrid_offset_value = Find<Grid>("CPUoverrid_offset_value");
            R_sliderCPU_RatioINC11 = Find<Rectangle>("R_sliderCPU_RatioINC11");
            T_CPUoverrid_offsetMin = Find<TextBlock>("T_CPUoverrid_offsetMin");
            T_CPUoverrid_offsetMax = Find<TextBlock>("T_CPUoverrid_offsetMax");
            SL_CPUoverrid_offset = Find<Slider>("SL_CPUoverrid_offset");
            G_T_CPUoverrid_offsetINC = Find<Grid>("G_T_CPUoverrid_offsetINC");
            T_CPUoverrid_offsetINC = Find<TextBlock>("T_CPUoverrid_offsetINC");
            comboBox_CPUoverrid_offset = Find<ComboBox>("comboBox_CPUoverrid_offset");
            T_unit_x5 = Find<TextBlock>("T_unit_x5");
            R_sliderCPU_RatioINC9 = Find<Rectangle>("R_sliderCPU_RatioINC9");
            SP_VRset = Find<StackPanel>("SP_VRset");
            SP_VRlimit_onoff = Find<StackPanel>("SP_VRlimit_onoff");
            Image_icon_overclock_png_Copy1 = Find<Image>("Image_icon_overclock_png_Copy1");
            t_VRlimit = Find<TextBlock>("t_VRlimit");
            // If this check box's markup enables IsThreeState, a click can move IsChecked to null.
            // That raises Indeterminate rather than Checked, and no Indeterminate handler is
            // attached here.
            check_VRAuto = Find<CheckBox>("check_VRAuto");
            SP_VR = Find<StackPanel>("SP_VR");
            grid_CPUVRlimit = Find<Grid>("grid_CPUVRlimit");
            R_sliderCPU_VRINC_Copy = Find<Rectangle>("R_sliderCPU_VRINC_Copy");
            grid_VRlimit = Find<Grid>("grid_VRlimit");
            R_sliderCPU_VRINC = Find<Rectangle>("R_sliderCPU_VRINC");
            T_CVRMin = Find<TextBlock>("T_CVRMin");
            T_CVRMax = Find<TextBlock>("T_CVRMax");
            SL_VR = Find<Slider>("SL_VR");
            G_T_CPU_VRINC = Find<Grid>("G_T_CPU_VRINC");
            T_CPU_VRINC = Find<TextBlock>("T_CPU_VRINC");
            comboBox_CPUVRMinc = Find<ComboBox>("comboBox_CPUVRMinc");
            T_unit_x2 = Find<TextBlock>("T_unit_x2");
            Setting_PageBTN = Find<Grid>("Setting_PageBTN");
            SP_SetPageBTN = Find<StackPanel>("SP_SetPageBTN");
            SP_RBTN_FAN = Find<StackPanel>("SP_RBTN_FAN");
            RBTN_FAN = Find<RadioButton>("RBTN_FAN");
            SP_RBTN_CPU = Find<StackPanel>("SP_RBTN_CPU");
            RBTN_CPU = Find<RadioButton>("RBTN_CPU");
            SP_RBTN_MEM = Find<StackPanel>("SP_RBTN_MEM");
            RBTN_MEM = Find<RadioButton>("RBTN_MEM");
            SP_RBTN_GPU = Find<StackPanel>("SP_RBTN_GPU");
            RBTN_GPU = Find<RadioButton>("RBTN_GPU");
            info_status = Find<Grid>("info_status");
            T_CPU_voltage_Value = Find<TextBlock>("T_CPU_voltage_Value");
            image_cpu_voltage = Find<Image>("image_cpu_voltage");
            T_CPU_voltage = Find<TextBlock>("T_CPU_voltage");
            T_CPU_voltage_unit = Find<TextBlock>("T_CPU_voltage_unit");
            T_RAM_Size_Value = Find<TextBlock>("T_RAM_Size_Value");
            T_RAM_Usage_Value = Find<TextBlock>("T_RAM_Usage_Value");
            T_RAM_Size = Find<TextBlock>("T_RAM_Size");
            T_RAM_Size_unit = Find<TextBlock>("T_RAM_Size_unit");
            T_RAM_Size_Copy = Find<TextBlock>("T_RAM_Size_Copy");
            T_RAM_Size_unit_Copy = Find<TextBlock>("T_RAM_Size_unit_Copy");
            progressBar_RAM_Usage = Find<ProgressBar>("progressBar_RAM_Usage");
            // ConnectLayout attaches no handler to UC_DialogBox; the field is only filled here.
            UC_DialogBox = Find<UserControl_DialogBox>("UC_DialogBox");

            // All lookups are done before the first subscription, so no handler can run while
            // fields are still unassigned. If any field used from here on is null, the
            // subscription on it throws NullReferenceException, and every handler after it is left
            // unattached.
            RBTN_GPU1.Checked += RBTN_GPU1_Checked;
            // If the markup marks RBTN_GPU1 or RBTN_GPU2 as checked, that Checked event fired
            // during LoadComponent with no handler attached, so neither handler runs for the
            // starting state. If the two share a radio group, the button being cleared raises
            // Unchecked, which nothing here handles.
            RBTN_GPU2.Checked += RBTN_GPU2_Checked;
            // WPF raises ValueChanged for any change to Value. That includes a change made from
            // code and a clamp caused by setting Minimum or Maximum. For example, lowering Maximum
            // from 200 to 100 while Value is 150 raises it with NewValue 100.
            slider_CoreInc.ValueChanged += slider_CoreInc_ValueChanged;
            // SelectionChanged also fires when code sets SelectedIndex or SelectedItem, and when a
            // selected item is removed from the box's items. The slider handler and this handler
            // can therefore each be entered by code running in the other.
            comboBox_GPUMinc.SelectionChanged += comboBox_GPUMinc_SelectionChanged;
            // ValueChanged uses RoutedPropertyChangedEventHandler<double>, so each slider handler
            // receives OldValue and NewValue as doubles. Dragging the thumb raises it many times,
            // once for each change of Value while moving, not only when the thumb is released.
            slider_VRAMInc.ValueChanged += slider_VRAMInc_ValueChanged;
            comboBox_VRAMinc.SelectionChanged += comboBox_VRAMinc_SelectionChanged;
            // The suffix 1 slider and box are subscribed after the unsuffixed ones, but
            // subscription order has no effect on when each event fires. Each event runs only the
            // handlers attached to its own control.
            slider_CoreInc1.ValueChanged += slider_CoreInc1_ValueChanged;
            comboBox_GPUMinc1.SelectionChanged += comboBox_GPUMinc1_SelectionChanged;
            slider_VRAMInc1.ValueChanged += slider_VRAMInc1_ValueChanged;
            comboBox_VRAMinc1.SelectionChanged += comboBox_VRAMinc1_SelectionChanged;
            // Save and Reset are wired separately for each settings pane: GPU, fan, memory and
            // CPU. Each Click handler is tied to its own pane's buttons only.
            BTN_Reset_GPUOC.Click += BTN_Reset_GPUOC_Click;
            // By default, Button.Click is raised when the mouse button is released over the
            // button. It is also raised from the keyboard when the button has focus, so a Save or
            // Reset handler can run without any mouse click.
            BTN_SAVE_GPUOC.Click += BTN_SAVE_GPUOC_Click;
            BTN_Reset_Fan.Click += BTN_Reset_Fan_Click;
            BTN_SAVE_Fan.Click += BTN_SAVE_Fan_Click;
            // slider_FAN_AutoOffset and comboBox_FanAutoOffset are the one slider and box pair in
            // the fan pane. T_FanAutoOffset and the min and max TextBlocks next to them have no
            // handler.
            slider_FAN_AutoOffset.ValueChanged += slider_FAN_AutoOffset_ValueChanged;
            comboBox_FanAutoOffset.SelectionChanged += comboBox_FanAutoOffset_SelectionChanged;
            // The three custom-fan target buttons are wired only to Checked. Picking a target from
            // code runs the same handler as a user pick, and re-clicking the current target does
            // nothing.
            RB_customFanCPU.Checked += RB_customFanCPU_Checked;
            // RB_customFanGPU1 and RB_customFanGPU2 use the same GPU1 and GPU2 digits as
            // UC_FanTable_GPU1 and UC_FanTable_GPU2. Those digits are the only link between a
            // button and a table in this code.
            RB_customFanGPU1.Checked += RB_customFanGPU1_Checked;
            RB_customFanGPU2.Checked += RB_customFanGPU2_Checked;
            // RB_FAN_auto's Checked is attached before its Click, but the order of subscription to
            // two different events does not decide which one fires first; WPF's own event order
            // does.
            RB_FAN_auto.Checked += RB_FAN_auto_Checked;
            // On a user click of an unselected mode, WPF raises Checked first and then Click. The
            // fan-mode handlers pair run in that order for a single user action. Only Checked runs
            // when the mode is set from code.
            RB_FAN_auto.Click += RB_FAN_auto_Click;
            // RB_FAN_max, RB_FAN_custom and RB_FAN_Maxq follow the same Checked and Click wiring,
            // each with its own pair of handlers. No handler is shared between two fan modes.
            RB_FAN_max.Checked += RB_FAN_max_Checked;
            RB_FAN_max.Click += RB_FAN_max_Click;
            RB_FAN_custom.Checked += RB_FAN_custom_Checked;
            RB_FAN_custom.Click += RB_FAN_custom_Click;
            RB_FAN_Maxq.Checked += RB_FAN_Maxq_Checked;
            RB_FAN_Maxq.Click += RB_FAN_Maxq_Click;
            // The memory pane's Reset and Save are wired only to their own Click handlers. Neither
            // button is linked here to the profile buttons or the timing boxes.
            BTN_Reset_MemoryOC.Click += BTN_Reset_MemoryOC_Click;
            BTN_SAVE_MemoryOC.Click += BTN_SAVE_MemoryOC_Click;
            // Only Click is wired for the profiles. Code that restores a saved profile by setting
            // IsChecked changes the selection without running these handlers.
            RB_MEM_Default.Click += RB_MEM_Default_Click;
            // Each profile button has its own Click handler. If the four buttons share one radio
            // group, a user click on one clears the others without running their handlers, because
            // only Click is subscribed.
            RB_MEM_Custom.Click += RB_MEM_Custom_Click;
            RB_MEM_XMP1.Click += RB_MEM_XMP1_Click;
            RB_MEM_XMP2.Click += RB_MEM_XMP2_Click;
            // One handler serves every custom timing box, including the voltage box box_tV2.
            // Adding a timing box means adding a line here, and the shared handler must recognise
            // it through the sender.
            box_tCL2.SelectionChanged += box_tCustom_SelectionChanged;
            // SelectionChanged passes the box as sender, with a SelectionChangedEventArgs holding
            // AddedItems and RemovedItems. Clearing a selection from code with SelectedIndex = -1
            // raises it with AddedItems empty, so the shared handler can be entered with no new
            // item.
            box_tRCD2.SelectionChanged += box_tCustom_SelectionChanged;
            box_tRas2.SelectionChanged += box_tCustom_SelectionChanged;
            box_tFAW2.SelectionChanged += box_tCustom_SelectionChanged;
            box_tRFC2.SelectionChanged += box_tCustom_SelectionChanged;
            box_tRRD2.SelectionChanged += box_tCustom_SelectionChanged;
            box_tRTP2.SelectionChanged += box_tCustom_SelectionChanged;
            box_tWR2.SelectionChanged += box_tCustom_SelectionChanged;
            box_tWTR2.SelectionChanged += box_tCustom_SelectionChanged;
            box_tV2.SelectionChanged += box_tCustom_SelectionChanged;
            // box_reference is the only box on the reference and ratio row with a handler. The
            // second box on that row, box_ratio, is not subscribed.
            box_reference.SelectionChanged += box_reference_SelectionChanged;
            // The CPU pane's Save and Reset are subscribed just before its rows. As in the other
            // panes, each button gets its own Click handler and no other event.
            BTN_Reset_CPUOC.Click += BTN_Reset_CPUOC_Click;
            BTN_SAVE_CPUOC.Click += BTN_SAVE_CPUOC_Click;
            // Ratio sliders 1 to 8 each get their own ValueChanged and SelectionChanged handler.
            // The numbers in the handler names follow the numbers in the control names, so a
            // rename must keep both in step.
            SL_ratio1.ValueChanged += SL_ratio1_ValueChanged;
            // Each ratio box is subscribed straight after its slider. Row n's slider and box carry
            // the same digit n in both their control names and their handler names.
            comboBox_CPURatioMinc1.SelectionChanged += comboBox_CPURatioMinc1_SelectionChanged;
            SL_ratio2.ValueChanged += SL_ratio2_ValueChanged;
            comboBox_CPURatioMinc2.SelectionChanged += comboBox_CPURatioMinc2_SelectionChanged;
            SL_ratio3.ValueChanged += SL_ratio3_ValueChanged;
            comboBox_CPURatioMinc3.SelectionChanged += comboBox_CPURatioMinc3_SelectionChanged;
            SL_ratio4.ValueChanged += SL_ratio4_ValueChanged;
            comboBox_CPURatioMinc4.SelectionChanged += comboBox_CPURatioMinc4_SelectionChanged;
            SL_ratio5.ValueChanged += SL_ratio5_ValueChanged;
            comboBox_CPURatioMinc5.SelectionChanged += comboBox_CPURatioMinc5_SelectionChanged;
            SL_ratio6.ValueChanged += SL_ratio6_ValueChanged;
            comboBox_CPURatioMinc6.SelectionChanged += comboBox_CPURatioMinc6_SelectionChanged;
            SL_ratio7.ValueChanged += SL_ratio7_ValueChanged;
            comboBox_CPURatioMinc7.SelectionChanged += comboBox_CPURatioMinc7_SelectionChanged;
            SL_ratio8.ValueChanged += SL_ratio8_ValueChanged;
            comboBox_CPURatioMinc8.SelectionChanged += comboBox_CPURatioMinc8_SelectionChanged;
            // The cache ratio pair follows the ratio rows with its own handlers,
            // SL_Cratio_ValueChanged and comboBox_CPUCRatioMinc_SelectionChanged. It shares none
            // with the eight ratio rows.
            SL_Cratio.ValueChanged += SL_Cratio_ValueChanged;
            comboBox_CPUCRatioMinc.SelectionChanged += comboBox_CPUCRatioMinc_SelectionChanged;
            // Each of the three power limit pairs is wired to its own slider and box handlers, in
            // the order PL1, time, PL2, which matches their declaration order.
            SL_powerlimit1.ValueChanged += SL_powerlimit1_ValueChanged;
            comboBox_CPUPL1Minc.SelectionChanged += comboBox_CPUPL1Minc_SelectionChanged;
            SL_powerlimitTime.ValueChanged += SL_powerlimitTime_ValueChanged;
            comboBox_CPUPLTMinc.SelectionChanged += comboBox_CPUPLTMinc_SelectionChanged;
            SL_powerlimit2.ValueChanged += SL_powerlimit2_ValueChanged;
            comboBox_CPUPL2Minc.SelectionChanged += comboBox_CPUPL2Minc_SelectionChanged;
            // Click only, so this handler runs for user clicks. It also runs when the adaptive
            // mode is already selected, and it does not run when the mode is selected from code.
            BTN_CPUAdaptive.Click += BTN_CPUAdaptive_Click;
            // Each voltage slider is paired with its own combo box handler, the same way as the
            // ratio and power-limit rows above.
            SL_CPUAdaptive.ValueChanged += SL_CPUAdaptive_ValueChanged;
            comboBox_CPUAdaptive.SelectionChanged += comboBox_CPUAdaptive_SelectionChanged;
            // If BTN_CPUAdaptive and BTN_CPUOverride share a radio group, a user click on override
            // clears adaptive without running BTN_CPUAdaptive_Click, and the other way round. Only
            // Click is subscribed on each.
            BTN_CPUOverride.Click += BTN_CPUOverride_Click;
            // The override pair and the offset pair below it are wired separately, so the override
            // row and the offset row never run each other's handlers.
            SL_CPUoverride_override.ValueChanged += SL_CPUoverride_override_ValueChanged;
            comboBox_CPUoverride_override.SelectionChanged += comboBox_CPUoverride_override_SelectionChanged;
            SL_CPUoverrid_offset.ValueChanged += SL_CPUoverrid_offset_ValueChanged;
            comboBox_CPUoverrid_offset.SelectionChanged += comboBox_CPUoverrid_offset_SelectionChanged;
            // A user click that checks the box raises Checked and then Click. A user click that
            // clears it raises only Click, because Unchecked is not subscribed. Setting IsChecked
            // to true from code raises only Checked.
            check_VRAuto.Click += check_VRAuto_Click;
            check_VRAuto.Checked += check_VRAuto_Checked;
            // The VR slider and box are wired independently of check_VRAuto. Changing the check
            // box runs only its own handlers, not the slider's or the box's.
            SL_VR.ValueChanged += SL_VR_ValueChanged;
            comboBox_CPUVRMinc.SelectionChanged += comboBox_CPUVRMinc_SelectionChanged;
            // The settings tab buttons are subscribed last. Any handler that switches panes can
            // rely on every field above having been assigned.
            RBTN_FAN.Checked += RBTN_FAN_Checked;
            // RBTN_CPU, RBTN_MEM and RBTN_GPU each get their own Checked handler. If the markup
            // pre-checks a tab, its Checked fired during LoadComponent, so that tab's handler does
            // not run for the starting state.
            RBTN_CPU.Checked += RBTN_CPU_Checked;
            RBTN_MEM.Checked += RBTN_MEM_Checked;
            // RBTN_GPU.Checked is the last subscription. Once it is attached, ConnectLayout
            // returns, and InitializeComponent has nothing left to do.
            RBTN_GPU.Checked += RBTN_GPU_Checked;
        }
    }
}
