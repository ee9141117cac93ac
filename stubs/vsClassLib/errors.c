/*
 * errors.c - STAND-IN for the native vision library: readable messages for the result flags that are set.
 * The flag names are those of the wrapper's ResultFlags enums.
 */
#include "vsInternal.h"
#include <stdio.h>

static const VsFlagName kVisionEnviron[] = {
    {0x1u, "ACQUIRE_INVALID_CAM_IMAGE"},
    {0x2u, "ACQUIRE_DEVICE_NOT_SUPPORTED"},
    {0x4u, "ACQUIRE_STOP_LIVE_FAILED"},
    {0x8u, "ACQUIRE_INVALID_ACQ_OBJECT"},
    {0x10u, "ACQUIRE_INVALID_WAIT"},
    {0x20u, "ACQUIRE_DIRECT_SHOW_ERROR"},
    {0x21u, "ACQUIRE_DIRECT_SHOW_ERROR_TYPE1"},
    {0x22u, "ACQUIRE_DIRECT_SHOW_TRIGGERED_TIME_OUT"},
    {0x23u, "ACQUIRE_DIRECT_SHOW_COPY_IMAGE_FAILED"},
    {0x24u, "ACQUIRE_DIRECT_SHOW_LIVE_ACQUIRE_STOP_TIMED_OUT"},
    {0x25u, "ACQUIRE_DIRECT_SHOW_BAD_SELECTED_RESOLUTION"},
    {0x26u, "ACQUIRE_DIRECT_SHOW_RESOLUTION_NOT_USABLE"},
    {0x27u, "ACQUIRE_DIRECT_SHOW_OPEN_DEVICED_FAILED"},
    {0x28u, "ACQUIRE_DIRECT_SHOW_SET_DEVICE_PROPERTY_FAILED"},
    {0x29u, "ACQUIRE_DIRECT_SHOW_PROPERTY_ASSERTING_ACQUIRE_FAILED"},
    {0x2au, "ACQUIRE_DIRECT_SHOW_DEVICE_NOT_OPEN"},
    {0x2bu, "ACQUIRE_DIRECT_SHOW_SET_HW_TRIGGER_FAILED"},
    {0x2cu, "ACQUIRE_DIRECT_SHOW_SET_SW_TRIGGER_FAILED"},
    {0x2du, "ACQUIRE_DIRECT_SHOW_FRAME_RESET_EVENT_FAILED"},
    {0x2eu, "ACQUIRE_DIRECT_SHOW_SET_MODE_FAILED"},
    {0x30u, "ACQUIRE_DIRECT_SHOW_STREAM_DEVICE_RUN_FAILED"},
    {0x31u, "ACQUIRE_DIRECT_SHOW_STREAM_DEVICE_STOP_FAILED"},
    {0x32u, "ACQUIRE_DIRECT_SHOW_STREAM_DEVICE_ONESHOT_ENABLE_FAILED"},
    {0x33u, "ACQUIRE_DIRECT_SHOW_STREAM_DEVICE_ONESHOT_DISABLE_FAILED"},
    {0x40u, "ACQUIRE_TIMED_OUT"},
    {0x80u, "ACQUIRE_NOT_ASYNC_TRIGGER"},
    {0x100u, "ACQUIRE_INVALID_VISION_OBJECT"},
    {0x200u, "ACQUIRE_WAIT_FOR_LIVE"},
    {0x400u, "ACQUIRE_ALLOCATION_FAILED"},
    {0x800u, "ACQUIRE_INCOMPATIBLE_CAM_IMAGES"},
    {0x1000u, "ACQUIRE_INVALID_INPUT_CHANNELS"},
    {0x2000u, "ACQUIRE_TRIGGER_WHILE_ACTIVE"},
    {0x4000u, "ACQUIRE_IPORT_STRUCT_INVALID"},
    {0x8000u, "ACQUIRE_NO_CAMERA"},
    {0x20000u, "ACQUIRE_REALLOCATION"},
    {0x40000u, "ACQUIRE_NEVER_ACQUIRED"},
    {0x80000u, "ACQUIRE_CLIPPED"},
    {0x100000u, "ACQUIRE_LIVE_RUNNING"},
    {0, NULL}};
static const VsFlagName kArcFitter[] = {
    {0x1u, "FITARC_UNREASONABLE_COORD"},
    {0x2u, "FITARC_TOO_FEW_POINTS_FOR_FIT"},
    {0x4u, "FITARC_GRAPHICS_ALLOC_FAILED"},
    {0x8u, "FITARC_INVALID_ACQUISITION"},
    {0x10u, "FITARC_INVALID_CAM_IMAGE"},
    {0x20u, "FITARC_MAP_IMAGE_FAILED"},
    {0x40u, "FITARC_ALLOC_FAILED"},
    {0x80u, "FITARC_INCONSISTANT_ARGS"},
    {0x100u, "FITARC_NO_LICENSE"},
    {0x10000u, "FITARC_CLIPPED"},
    {0x20000u, "FITARC_OVERFLOW"},
    {0, NULL}};
static const VsFlagName kArithmetic[] = {
    {0x1u, "ARITH_INVALID_CAM_IMAGE"},
    {0x2u, "ARITH_INVALID_STRUCT"},
    {0x4u, "ARITH_INVALID_MSB"},
    {0x8u, "ARITH_INVALID_SHIFT_VALUE"},
    {0x10u, "ARITH_RECT_OUT_BOUND"},
    {0x20u, "ARITH_INVALID_OPTION"},
    {0x40u, "ARITH_INVALID_ACQUISITION"},
    {0x80u, "ARITH_UNDEFINED_LUT"},
    {0x100u, "ARITH_ALLOC_FAILED"},
    {0x200u, "ARITH_UNEQUAL_PIXEL_DEPTHS"},
    {0x400u, "ARITH_NO_LICENSE"},
    {0x10000u, "ARITH_RECT_CLIPPED"},
    {0x20000u, "ARITH_BIG_CHANGE"},
    {0x40000u, "ARITH_SMALL_CHANGE"},
    {0, NULL}};
static const VsFlagName kAutoGainOffset[] = {
    {0x1u, "AUTOGAIN_INVALID_CAM_IMAGE"},
    {0x2u, "AUTOGAIN_BAD_STRUCT"},
    {0x4u, "AUTOGAIN_TOOL_OUTSIDE_IMAGE"},
    {0x8u, "AUTOGAIN_IMAGE_TOO_SATURATED"},
    {0x20u, "AUTOGAIN_INVALID_SATURATION_THRESHOLD"},
    {0x40u, "AUTOGAIN_ERROR_CREATING_HISTOGRAM"},
    {0x80u, "AUTOGAIN_ACQUIRE_FAILED"},
    {0x100u, "AUTOGAIN_HISTOGRAM_FAILED"},
    {0x200u, "AUTOGAIN_NO_LICENSE"},
    {0x10000u, "AUTOGAIN_TOOL_CLIPPED_BY_IMAGE"},
    {0, NULL}};
static const VsFlagName kBMorph[] = {
    {0x1u, "BMORPH_INVALID_CAM_IMAGE"},
    {0x2u, "BMORPH_INVALID_STRUCT"},
    {0x4u, "BMORPH_INVALID_BITPLANE"},
    {0x8u, "BMORPH_INVALID_OPERATION"},
    {0x10u, "BMORPH_INVALID_PROTECT"},
    {0x20u, "BMORPH_RECT_OUT_BOUND"},
    {0x40u, "BMORPH_ALLOC_FAILED"},
    {0x80u, "BMORPH_INVALID_ACQUISITION"},
    {0x100u, "BMORPH_NO_LICENSE"},
    {0x10000u, "BMORPH_RECT_CLIPPED"},
    {0x20000u, "BMORPH_BIG_CHANGE"},
    {0x40000u, "BMORPH_SMALL_CHANGE"},
    {0, NULL}};
static const VsFlagName kBoxcar[] = {
    {0x1u, "BOXCAR_INVALID_CAM_IMAGE"},
    {0x2u, "BOXCAR_INVALID_STRUCT"},
    {0x4u, "BOXCAR_INVALID_KERNEL_SIZE"},
    {0x8u, "BOXCAR_RECT_OUT_BOUND"},
    {0x10u, "BOXCAR_ALLOC_FAILED"},
    {0x20u, "BOXCAR_INVALID_ACQUISITION"},
    {0x40u, "BOXCAR_NO_LICENSE"},
    {0x10000u, "BOXCAR_RECT_CLIPPED"},
    {0, NULL}};
static const VsFlagName kCTemplate[] = {
    {0x1u, "CTEMPLATE_INVALID_CAM_IMAGE"},
    {0x2u, "CTEMPLATE_ALLOC_FAILED"},
    {0x4u, "CTEMPLATE_INVALID_DEPTH"},
    {0x8u, "CTEMPLATE_TOOL_OUTSIDE_IMAGE"},
    {0x10u, "CTEMPLATE_UNIFORM_TEMPLATE"},
    {0x20u, "CTEMPLATE_TOO_SMALL"},
    {0x100u, "CTEMPLATE_INVALID_ACQUISITION"},
    {0x10000u, "CTEMPLATE_OFF_AXIS_ANGLE"},
    {0x20000u, "CTEMPLATE_TOOL_CLIPPED_BY_IMAGE"},
    {0x200u, "CTEMPLATE_INVALID_TEMPLATE"},
    {0x400u, "CTEMPLATE_OPEN_FAILED"},
    {0x800u, "CTEMPLATE_IO_FAILED"},
    {0x2000u, "CTEMPLATE_INVALID_TEMPLATE_FILE"},
    {0x4000u, "CTEMPLATE_DELETE_FAILED"},
    {0, NULL}};
static const VsFlagName kClearGrip[] = {
    {0x1u, "CLEARGRIP_INVALID_CAM_IMAGE"},
    {0x2u, "CLEARGRIP_EMPTY_RECT"},
    {0x8u, "CLEARGRIP_RECT_OUT_BOUND"},
    {0x10u, "CLEARGRIP_NO_LICENSE"},
    {0x20u, "CLEARGRIP_ALLOC_FAILED"},
    {0x40u, "CLEARGRIP_SUBTOOL_FAILED"},
    {0x200u, "CLEARGRIP_WRITERECT_FAILED"},
    {0x10000u, "CLEARGRIP_RECT_CLIPPED"},
    {0, NULL}};
static const VsFlagName kConnectivity[] = {
    {0x1u, "CONN_INVALID_PARAMETER"},
    {0x2u, "CONN_INIT_ENV_FAILED"},
    {0x4u, "CONN_ALLOC_ENV_FAILED"},
    {0x8u, "CONN_INVALID_ENV"},
    {0x10u, "CONN_INVALID_ENV_TO_RECYCLE"},
    {0x20u, "CONN_RECYCLE_FAILED"},
    {0x40u, "CONN_NO_CURRENT_BLOB"},
    {0x80u, "CONN_BLOB_SUPPLY_EXHAUSTED"},
    {0x100u, "CONN_BLOB_TABLE_EXHAUSTED"},
    {0x200u, "CONN_RUN_LENGTHS_EXHAUSTED"},
    {0x400u, "CONN_INVALID_ACQUISITION"},
    {0x800u, "CONN_NO_LICENSE"},
    {0x1000u, "CONN_TMP_SURF_CREATE_FAILED"},
    {0x2000u, "CONN_16BIT_MULTILEVEL"},
    {0x10000u, "CONN_TOOL_RECT_CLIPPED"},
    {0x20000u, "CONN_INVALID_BITPLANE"},
    {0x40000u, "CONN_INVALID_BLACK_TO_WHITE"},
    {0x80000u, "CONN_INVALID_WHITE_TO_BLACK"},
    {0, NULL}};
static const VsFlagName kConvolve[] = {
    {0x80u, "CONV_NO_AP"},
    {0x1u, "CONV_INVALID_CAM_IMAGE"},
    {0x2u, "CONV_INVALID_STRUCT"},
    {0x4u, "CONV_INVALID_MSB"},
    {0x8u, "CONV_INVALID_SHIFT_AMOUNT"},
    {0x10u, "CONV_INVALID_KERNEL_SIZE"},
    {0x20u, "CONV_INVALID_KERNEL_INDEX"},
    {0x40u, "CONV_RECT_OUT_BOUND"},
    {0x100u, "CONV_INVALID_ACQUISITION"},
    {0x200u, "CONV_NO_LICENSE"},
    {0x10000u, "CONV_RECT_CLIPPED"},
    {0x20000u, "CONV_BIG_CHANGE"},
    {0x40000u, "CONV_SMALL_CHANGE"},
    {0x80000u, "CONV_DATA_OVERFLOW"},
    {0x100000u, "CONV_COPY_REQUIRED"},
    {0, NULL}};
static const VsFlagName kCorrelate[] = {
    {0x1u, "CORRELATE_INVALID_CAM_IMAGE"},
    {0x2u, "CORRELATE_INVALID_TEMPLATE"},
    {0x4u, "CORRELATE_ALLOC_FAILED"},
    {0x20u, "CORRELATE_INVALID_CORRELATE_OBJECT"},
    {0x100u, "CORRELATE_INVALID_DEPTH"},
    {0x400u, "CORRELATE_TOOL_OUTSIDE_IMAGE"},
    {0x800u, "CORRELATE_INVALID_MINSCORE"},
    {0x1000u, "CORRELATE_TIMED_OUT"},
    {0x2000u, "CORRELATE_INVALID_ACQUISITION"},
    {0x4000u, "CORRELATE_NO_LICENSE"},
    {0x10000u, "CORRELATE_OFF_AXIS_ANGLE"},
    {0x20000u, "CORRELATE_TOOL_CLIPPED_BY_IMAGE"},
    {0x40000u, "CORRELATE_REALLOCATION"},
    {0x80000u, "CORRELATE_DEPTH_MISMATCH"},
    {0x100000u, "CORRELATE_MATCHES_RESTRICTED"},
    {0, NULL}};
static const VsFlagName kEdgeFilter[] = {
    {0x1u, "EFILTER_INVALID_CAM_IMAGE"},
    {0x2u, "EFILTER_INVALID_STRUCT"},
    {0x4u, "EFILTER_INVALID_MSB"},
    {0x8u, "EFILTER_INVALID_SHIFT"},
    {0x10u, "EFILTER_INVALID_OPTION"},
    {0x20u, "EFILTER_INVALID_BITPLANE"},
    {0x40u, "EFILTER_INVALID_RECT"},
    {0x80u, "EFILTER_RECT_OUT_BOUND"},
    {0x100u, "EFILTER_ALLOC_FAILED"},
    {0x200u, "EFILTER_INVALID_PROTECT"},
    {0x400u, "EFILTER_INVALID_ACQUISITION"},
    {0x800u, "EFILTER_UNSUPPORTED"},
    {0x1000u, "EFILTER_NO_LICENSE"},
    {0x10000u, "EFILTER_RECT_CLIPPED"},
    {0x20000u, "EFILTER_LOAD_LUT"},
    {0x40000u, "EFILTER_BIG_CHANGE"},
    {0x80000u, "EFILTER_SMALL_CHANGE"},
    {0, NULL}};
static const VsFlagName kEdgeLocator[] = {
    {0x1u, "EDGELOC_INVALID_CAM_IMAGE"},
    {0x2u, "EDGELOC_INVALID_LENGTH"},
    {0x4u, "EDGELOC_LINE_OUTSIDE_IMAGE"},
    {0x8u, "EDGELOC_ALLOC_FAILED"},
    {0x10000u, "EDGELOC_LINE_CLIPPED"},
    {0x20000u, "EDGELOC_TOO_MANY_EDGES"},
    {0, NULL}};
static const VsFlagName kFTemplate[] = {
    {0x1u, "FTEMPLATE_ALLOC_FAILED"},
    {0x2u, "FTEMPLATE_DELETE_FAILED"},
    {0x4u, "FTEMPLATE_FINDER_FAILED"},
    {0x8u, "FTEMPLATE_INVALID_ACQUISITION"},
    {0x10u, "FTEMPLATE_INVALID_ANGLES"},
    {0x20u, "FTEMPLATE_INVALID_CAM_IMAGE"},
    {0x40u, "FTEMPLATE_INVALID_DEPTH"},
    {0x80u, "FTEMPLATE_INVALID_SCALE_FACTORS"},
    {0x100u, "FTEMPLATE_INVALID_TEMPLATE"},
    {0x200u, "FTEMPLATE_IO_FAILED"},
    {0x400u, "FTEMPLATE_NO_LICENSE"},
    {0x10000u, "FTEMPLATE_NOT_TRAINED"},
    {0x800u, "FTEMPLATE_OFF_AXIS_ANGLE"},
    {0x1000u, "FTEMPLATE_OPEN_FAILED"},
    {0x20000u, "FTEMPLATE_TOOL_CLIPPED_BY_IMAGE"},
    {0x2000u, "FTEMPLATE_TOOL_OUTSIDE_IMAGE"},
    {0x4000u, "FTEMPLATE_TOO_SMALL"},
    {0x8000u, "FTEMPLATE_UNIFORM_TEMPLATE"},
    {0x40000u, "FTEMPLATE_MATCHES_RESTRICTED"},
    {0x80000u, "FTEMPLATE_NOT_CALIBRATED"},
    {0x100000u, "CAMERA_NOT_CALIBRATED"},
    {0, NULL}};
static const VsFlagName kFinder[] = {
    {0x1u, "FINDER_ALLOC_FAILED"},
    {0x2u, "FINDER_DIFF_TEMPLATE_TYPES"},
    {0x4u, "FINDER_INVALID_ACQUISITION"},
    {0x8u, "FINDER_INVALID_CAM_IMAGE"},
    {0x10u, "FINDER_INVALID_NUMBER_OF_TEMPLATES"},
    {0x20u, "FINDER_INVALID_OBJECT"},
    {0x40u, "FINDER_INVALID_TEMPLATE"},
    {0x80u, "FINDER_INVALID_TEMPLATE_ACCURACY"},
    {0x100u, "FINDER_INVALID_TEMPLATE_GAIN_OFFSET"},
    {0x200u, "FINDER_INVALID_TEMPLATE_SPEED"},
    {0x4000000u, "FINDER_DIFFERENT_CALIBRATIONS"},
    {0x800u, "FINDER_OFF_AXIS_ANGLE"},
    {0x1000u, "FINDER_TEMPLATE_OUTSIDE_ROI"},
    {0x2000u, "FINDER_TOOL_OUTSIDE_IMAGE"},
    {0x4000u, "FINDER_TRAINING_ABORTED"},
    {0x8000u, "FINDER_TRAINING_FAILED"},
    {0x10000u, "FINDER_ANGLES_SCALE_RESET"},
    {0x20000u, "FINDER_ACCURACY_OVR_SPECIFIED"},
    {0x40000u, "FINDER_DIFF_TEMPLATE_GAIN_OFFSET"},
    {0x80000u, "FINDER_FORCED_SLOW_LEARNING"},
    {0x100000u, "FINDER_PYRAMID_DEPTH_CLIPPED"},
    {0x200000u, "FINDER_PYRAMID_STRATEGY_RESET"},
    {0x400000u, "FINDER_TIMED_OUT"},
    {0x800000u, "FINDER_TOOL_CLIPPED_BY_IMAGE"},
    {0x1000000u, "FINDER_TEMPLATE_OR_IMAGE_NOT_CALIBRATED"},
    {0x2000000u, "FINDER_TEMPLATE_IMAGE_CALIBS_DIFFERENT"},
    {0, NULL}};
static const VsFlagName kGMorph[] = {
    {0x1u, "GMORPH_INVALID_CAM_IMAGE"},
    {0x2u, "GMORPH_INVALID_MSB"},
    {0x4u, "GMORPH_INVALID_OPERATION"},
    {0x8u, "GMORPH_RECT_OUT_BOUND"},
    {0x10u, "GMORPH_ALLOC_FAILED"},
    {0x10000u, "GMORPH_RECT_CLIPPED"},
    {0, NULL}};
static const VsFlagName kHistogram[] = {
    {0x1u, "HISTOGRAM_INVALID_CAM_IMAGE"},
    {0x2u, "HISTOGRAM_INVALID_MSB"},
    {0x4u, "HISTOGRAM_RECT_OUT_BOUND"},
    {0x8u, "HISTOGRAM_ALLOC_FAILED"},
    {0x10000u, "HISTOGRAM_RECT_CLIPPED"},
    {0, NULL}};
static const VsFlagName kLineFitter[] = {
    {0x1u, "FITLINE_UNREASONABLE_COORD"},
    {0x2u, "FITLINE_NOMINAL_OUTSIDE_IMAGE"},
    {0x4u, "FITLINE_TOO_FEW_POINTS_FOR_FIT"},
    {0x8u, "FITLINE_INVALID_CAM_IMAGE"},
    {0x10u, "FITLINE_WIDTH_TOO_SMALL"},
    {0x20u, "FITLINE_INVALID_ACQUISITION"},
    {0x40u, "FITLINE_ALLOC_FAILED"},
    {0x80u, "FITLINE_MAP_IMAGE_FAILED"},
    {0x100u, "FITLINE_INCONSISTANT_ARGS"},
    {0x200u, "FITLINE_NO_LICENSE"},
    {0x10000u, "FITLINE_NOMINAL_LINE_CLIPPED"},
    {0x20000u, "FITLINE_RECT_CLIPPED"},
    {0x40000u, "FITLINE_OVERFLOW"},
    {0x100000u, "FITLINE_TOO_MUCH_TRIMMING"},
    {0x200000u, "FITLINE_NOT_DRAWN"},
    {0x400000u, "FITLINE_DYNAMIC_ALLOC_FAILED"},
    {0x800000u, "FITLINE_MAPSURF_FAILED"},
    {0x1000000u, "FITLINE_EDGE_OVERFLOW"},
    {0x2000000u, "FITLINE_GRAPHIC_ALLOCATION_FAILED"},
    {0, NULL}};
static const VsFlagName kCountRotPixels[] = {
    {0x1u, "PIXCNT_ROT_INVALID_CAM_IMAGE"},
    {0x2u, "PIXCNT_ROT_EMPTY_RECT"},
    {0x4u, "PIXCNT_ROT_INVALID_BITPLANE"},
    {0x8u, "PIXCNT_ROT_INVALID_MODE"},
    {0x10u, "PIXCNT_ROT_RECT_OUT_BOUND"},
    {0x20u, "PIXCNT_ROT_NO_LICENSE"},
    {0x40u, "PIXCNT_ROT_ALLOC_FAILED"},
    {0x80u, "PIXCNT_ROT_SUBTOOL_FAILED"},
    {0x100u, "PIXCNT_ROT_INVALID_ACQUISITION"},
    {0x400u, "PIXCNT_ROT_WRITERECT_FAILED"},
    {0x800u, "PIXCNT_ROT_RECT_TOO_WIDE"},
    {0x2000u, "PIXCNT_ROT_MASK_CLIPPED"},
    {0x10000u, "PIXCNT_ROT_RECT_CLIPPED"},
    {0, NULL}};
static const VsFlagName kCountPixels[] = {
    {0x1u, "PIXCNTR_INVALID_CAM_IMAGE"},
    {0x4u, "PIXCNTR_INVALID_BITPLANE"},
    {0x8u, "PIXCNTR_INVALID_MODE"},
    {0x10u, "PIXCNTR_RECT_OUT_BOUND"},
    {0x20u, "PIXCNTR_INVALID_ACQUISITION"},
    {0x40u, "PIXCNTR_NO_LICENSE"},
    {0x80u, "PIXCNTR_ALLOC_FAILED"},
    {0x100u, "PIXCNTR_RECT_TOO_WIDE"},
    {0x10000u, "PIXCNTR_RECT_CLIPPED"},
    {0x20000u, "PIXCNTR_ZERO_COUNT"},
    {0x40000u, "PIXCNTR_BIG_CHANGE"},
    {0x80000u, "PIXCNTR_SMALL_CHANGE"},
    {0, NULL}};
static const VsFlagName kProjection[] = {
    {0x1u, "PROJ_INVALID_CAM_IMAGE"},
    {0x2u, "PROJ_INVALID_STRUCT"},
    {0x4u, "PROJ_INVALID_SHIFT"},
    {0x8u, "PROJ_RECT_OUT_BOUND"},
    {0x10u, "PROJ_INVALID_ACQUISITION"},
    {0x20u, "PROJ_ALLOC_FAILED"},
    {0x40u, "PROJ_NO_LICENSE"},
    {0x10000u, "PROJ_RECT_CLIPPED"},
    {0x20000u, "PROJ_BIG_CHANGE"},
    {0x40000u, "PROJ_SMALL_CHANGE"},
    {0, NULL}};
static const VsFlagName kSelfInspectRegion[] = {
    {0x1u, "INSPECT_REGION_INVALID_CAM_IMAGE"},
    {0x2u, "INSPECT_REGION_BAD_PART"},
    {0x4u, "INSPECT_REGION_INVALID_STRUCT"},
    {0x8u, "INSPECT_REGION_INVALID_INPUT_RECT"},
    {0x10u, "INSPECT_REGION_INVALID_ACQUISITION"},
    {0x20u, "INSPECT_REGION_SUBTOOL_FAILED"},
    {0x40u, "INSPECT_REGION_TOO_MANY_TOOLS_IN_SEQUENCE"},
    {0x80u, "INSPECT_REGION_INTERSECTION_OF_TOOLS_FAILED"},
    {0x100u, "INSPECT_REGION_ALLOC_FAILED"},
    {0, NULL}};
static const VsFlagName kThreshold[] = {
    {0x1u, "THRESHOLD_INVALID_CAM_IMAGE"},
    {0x2u, "THRESHOLD_INVALID_STRUCT"},
    {0x4u, "THRESHOLD_INVALID_BITPLANE"},
    {0x8u, "THRESHOLD_INVALID_MSB"},
    {0x10u, "THRESHOLD_INVALID_PROTECT"},
    {0x20u, "THRESHOLD_RECT_OUT_BOUND"},
    {0x40u, "THRESHOLD_INVALID_ACQUISITION"},
    {0x80u, "THRESHOLD_ALLOC_FAILED"},
    {0x100u, "THRESHOLD_NO_LICENSE"},
    {0x10000u, "THRESHOLD_RECT_CLIPPED"},
    {0x20000u, "THRESHOLD_BIG_CHANGE"},
    {0x40000u, "THRESHOLD_SMALL_CHANGE"},
    {0, NULL}};
static const VsFlagName kTransform[] = {
    {0x1u, "TRANSFORM_INVALID_CAM_IMAGE"},
    {0x2u, "TRANSFORM_ALLOC_FAILED"},
    {0x4u, "TRANSFORM_INVALID_TRANSFORM"},
    {0x8u, "TRANSFORM_INVALID_INPUT_RECT"},
    {0x10u, "TRANSFORM_INVALID_CLIPPING_RECT"},
    {0x20u, "TRANSFORM_INVALID_ACQUISITION"},
    {0x40u, "TRANSFORM_INVALID_STRUCT"},
    {0x80u, "TRANSFORM_NO_LICENSE"},
    {0x10000u, "TRANSFORM_INPUT_RECT_CLIPPED"},
    {0x20000u, "TRANSFORM_CLIPPING_RECT_CLIPPED"},
    {0, NULL}};
static const VsFlagName kCopy[] = {
    {0x1u, "COPY_INVALID_CAM_IMAGE"},
    {0x2u, "COPY_ALLOC_FAILED"},
    {0x4u, "COPY_INVALID_OBJECT"},
    {0x8u, "COPY_INVALID_INPUT_MSB"},
    {0x10u, "COPY_INVALID_OUTPUT_MSB"},
    {0x20u, "COPY_INVALID_BIT_DEPTH"},
    {0x40u, "COPY_INVALID_PYRAMID"},
    {0x80u, "COPY_INVALID_PROTECTION"},
    {0x100u, "COPY_INVALID_INPUT_RECT"},
    {0x200u, "COPY_INVALID_OUTPUT_RECT"},
    {0x400u, "COPY_INVALID_ZOOM_FACTOR"},
    {0x800u, "COPY_INVALID_ACQUISITION"},
    {0x20000u, "COPY_INPUT_RECT_CLIPPED"},
    {0x40000u, "COPY_OUTPUT_RECT_CLIPPED"},
    {0x80000u, "COPY_BIT_DEPTH_CLIPPED"},
    {0x100000u, "COPY_PIPE_REBUILT"},
    {0, NULL}};
static const VsFlagName kAutoThreshold[] = {
    {0x1u, "AUTOTHRESHOLD_INVALID_CAM_IMAGE"},
    {0x2u, "AUTOTHRESHOLD_TOOL_OUTSIDE_IMAGE"},
    {0x4u, "AUTOTHRESHOLD_INVALID_MAXINMSB"},
    {0x8u, "AUTOTHRESHOLD_INVALID_NUMTHRESHOLDS"},
    {0x10u, "AUTOTHRESHOLD_WAIT_ACQUIRE_FAILED"},
    {0x20u, "AUTOTHRESHOLD_TOOL_TOO_SMALL"},
    {0x40u, "AUTOTHRESHOLD_NO_LICENSE"},
    {0x80u, "AUTOTHRESHOLD_ALLOC_FAILED"},
    {0x10000u, "AUTOTHRESHOLD_TOOL_CLIPPED_BY_IMAGE"},
    {0, NULL}};
static const VsFlagName kCalibLoadStore[] = {
    {0x1u, "LOAD_CALIB_INVALID_FILENAME"},
    {0x2u, "LOAD_CALIB_INVALID_CAM_IMAGE"},
    {0x4u, "LOAD_CALIB_INVALID_FILE_TYPE"},
    {0, NULL}};
static const VsFlagName kTargetCalibrate[] = {
    {0x1u, "TCALIB_INVALID_CAM_IMAGE"},
    {0x2u, "TCALIB_INVALID_TARGET_NUMBER"},
    {0x4u, "TCALIB_NO_BLOB_FOUND"},
    {0x8u, "TCALIB_CIRCLE_NOT_FOUND"},
    {0x10u, "TCALIB_CONNECTIVITY_FAILED"},
    {0x20u, "TCALIB_LOC_SQUARES_FAILED"},
    {0x40u, "TCALIB_ALLOC_FAILED"},
    {0x80u, "TCALIB_INVALID_ACQUISITION"},
    {0x100u, "TCALIB_INVALID_PARAMETER"},
    {0, NULL}};
static const VsFlagName kLoadStoreImage[] = {
    {0x1u, "FILE_IO_INVALID_FILENAME"},
    {0x2u, "FILE_IO_INVALID_CAM_IMAGE"},
    {0x4u, "FILE_IO_INVALID_FILE_TYPE"},
    {0x8u, "FILE_IO_TIFF_INFO_INCOMPLETE"},
    {0x10u, "FILE_IO_RAW_INFO_INCORRECT"},
    {0x20u, "FILE_IO_GIF_INFO_INCOMPLETE"},
    {0x40u, "FILE_IO_UNSUPPORTED_BMP_FORMAT"},
    {0x100u, "FILE_IO_BAD_TIFF_PIXEL_RES"},
    {0x400u, "FILE_IO_INVALID_ACQUISITION"},
    {0x800u, "FILE_IO_ALLOC_FAILED"},
    {0x1000u, "FILE_IO_BAD_CCF_FORMAT"},
    {0x2000u, "FILE_IO_UNSUPPORTED_CCF_FORMAT"},
    {0x4000u, "FILE_IO_UNSUPPORTED_PNG_FORMAT"},
    {0, NULL}};

char *vsFlagsMessage(const char *pcTool, const VsFlagName *names, uint32_t flags)
{
    static __thread char buf[1024];
    int n = snprintf(buf, sizeof buf, "%s: ", pcTool);
    if (flags == 0) {
        snprintf(buf + n, sizeof buf - n, "OK");
        return buf;
    }
    for (const VsFlagName *f = names; f && f->pcName; f++)
        if (f->uFlag == flags) {
            snprintf(buf + n, sizeof buf - n, "%s", f->pcName);
            return buf;
        }
    uint32_t left = flags;
    for (const VsFlagName *f = names; f && f->pcName && n < (int)sizeof buf - 1; f++)
        if ((flags & f->uFlag) == f->uFlag && (left & f->uFlag)) {
            n += snprintf(buf + n, sizeof buf - n, "%s%s", left != flags ? ", " : "", f->pcName);
            left &= ~f->uFlag;
        }
    if (left && n < (int)sizeof buf - 1)
        snprintf(buf + n, sizeof buf - n, "%sflags 0x%x", left != flags ? ", " : "", left);
    return buf;
}

VS_API char *vsErrorString(void *ptObject)
{
    if (!ptObject)
        return vsFlagsMessage("vsErrorString", NULL, 0x1);
    const int32_t *hdr = ptObject;
    uint32_t flags = (uint32_t)hdr[1];
    switch (hdr[0]) {
    case VS_ST_ENVIRON: return vsFlagsMessage("VisionEnviron", kVisionEnviron, flags);
    case VS_ST_CAMIMAGE: return vsFlagsMessage("CamImage", kVisionEnviron, flags);
    case VS_ST_ARCFITTER: return vsFlagsMessage("ArcFitter", kArcFitter, flags);
    case VS_ST_ARITHMETIC: return vsFlagsMessage("Arithmetic", kArithmetic, flags);
    case VS_ST_AUTOGAIN: return vsFlagsMessage("AutoGainOffset", kAutoGainOffset, flags);
    case VS_ST_BMORPH: return vsFlagsMessage("BMorph", kBMorph, flags);
    case VS_ST_BOXCAR: return vsFlagsMessage("Boxcar", kBoxcar, flags);
    case VS_ST_CTEMPLATE: return vsFlagsMessage("CTemplate2D", kCTemplate, flags);
    case VS_ST_CLEARGRIP: return vsFlagsMessage("ClearGrip", kClearGrip, flags);
    case VS_ST_CONNECTIVITY: return vsFlagsMessage("Connectivity", kConnectivity, flags);
    case VS_ST_CONVOLVE: return vsFlagsMessage("Convolve", kConvolve, flags);
    case VS_ST_CORRELATE: return vsFlagsMessage("Correlate2D", kCorrelate, flags);
    case VS_ST_EDGEFILTER: return vsFlagsMessage("EdgeFilter", kEdgeFilter, flags);
    case VS_ST_EDGELOCATOR: return vsFlagsMessage("EdgeLocator", kEdgeLocator, flags);
    case VS_ST_FTEMPLATE: return vsFlagsMessage("FTemplate", kFTemplate, flags);
    case VS_ST_FINDER: return vsFlagsMessage("Finder", kFinder, flags);
    case VS_ST_GMORPH: return vsFlagsMessage("GMorph", kGMorph, flags);
    case VS_ST_HISTOGRAM: return vsFlagsMessage("Histogram", kHistogram, flags);
    case VS_ST_LINEFITTER: return vsFlagsMessage("LineFitter", kLineFitter, flags);
    case VS_ST_PIXCNTROT: return vsFlagsMessage("CountRotPixels", kCountRotPixels, flags);
    case VS_ST_PIXELCOUNTER: return vsFlagsMessage("CountPixels", kCountPixels, flags);
    case VS_ST_PROJECTION: return vsFlagsMessage("Projection", kProjection, flags);
    case VS_ST_SELFINSPECT: return vsFlagsMessage("SelfInspectRegion", kSelfInspectRegion, flags);
    case VS_ST_THRESHOLD: return vsFlagsMessage("Threshold", kThreshold, flags);
    case VS_ST_TRANSFORM: return vsFlagsMessage("Transform", kTransform, flags);
    case VS_ST_COPY: return vsFlagsMessage("Copy", kCopy, flags);
    default: return vsFlagsMessage("unknown object", NULL, flags);
    }
}

VS_API void vsErrorPrint(void *ptObject) { fprintf(stderr, "%s\n", vsErrorString(ptObject)); }

VS_API char *vsErrorCString(uint32_t uClass, int32_t iFlags)
{
    uint32_t flags = (uint32_t)iFlags;
    switch (uClass) {
    case VS_CLASS_AUTOTHRESHOLD: return vsFlagsMessage("AutoThreshold", kAutoThreshold, flags);
    case VS_CLASS_ACQUIRE: return vsFlagsMessage("Acquire", kVisionEnviron, flags);
    case VS_CLASS_CALIBLOADSTORE: return vsFlagsMessage("CalibLoadStore", kCalibLoadStore, flags);
    case VS_CLASS_TARGETCALIBRATE: return vsFlagsMessage("TargetCalibrate", kTargetCalibrate, flags);
    case VS_CLASS_FILEIO: return vsFlagsMessage("LoadStoreImage", kLoadStoreImage, flags);
    default: return vsFlagsMessage("unknown class", NULL, flags);
    }
}

VS_API void vsErrorCPrint(uint32_t uClass, int32_t iFlags) { fprintf(stderr, "%s\n", vsErrorCString(uClass, iFlags)); }
