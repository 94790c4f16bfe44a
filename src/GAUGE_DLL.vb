''' <summary>
''' Wraps native calls: the Windows high-resolution counter for timing, and a GAUGE50.dll interface
''' that addresses each display control by a Short id. Through that id it sets the control's type,
''' indexed values, text with units, and numeric properties read and written as Single.
''' </summary>
Module GAUGE_DLL
    ''' <summary>
    ''' Both values are 64-bit, matching the native LARGE_INTEGER; elapsed seconds equal the count
    ''' difference divided by the frequency, so 3,000,000 counts at 10,000,000 per second gives 0.3
    ''' s.
    ''' </summary>
    Declare Function QueryPerformanceCounter Lib "kernel32" (ByRef lpPerformanceCount As Long) As Integer
    Declare Function QueryPerformanceFrequency Lib "kernel32" (ByRef lpFrequency As Long) As Integer
    Declare Function DD_Set_HWND Lib "GAUGE50.dll" (ByVal ctrlId As Short, ByVal hWnd As Integer, ByVal newType As ControlEnum) As Integer
    Declare Function DD_Set_Type Lib "GAUGE50.dll" (ByVal ctrlId As Short, ByVal newType As ControlEnum) As Integer
    Declare Function DD_Set_Value Lib "GAUGE50.dll" (ByVal ctrlId As Short, ByVal newValue As Single, ByVal index As Integer) As Integer
    ''' <summary>
    ''' Both strings are marshalled as null-terminated ANSI text.
    ''' </summary>
    Declare Function DD_Set_Text Lib "GAUGE50.dll" (ByVal ctrlId As Short, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal newText As String, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal newUnits As String) As Integer

    Declare Function DD_Set_Prop Lib "GAUGE50.dll" (ByVal ctrlId As Short, ByVal propId As Short, ByVal newValue As Single) As Integer
    Declare Function DD_Get_Prop Lib "GAUGE50.dll" (ByVal ctrlId As Short, ByVal propId As Short) As Single
    ''' <summary>
    ''' Members number implicitly from 0, so GT_GAUGE is 0 and GT_XY_GRAPH is 5.
    ''' </summary>
    Enum ControlEnum
        GT_GAUGE
        GT_NUMBER
        GT_TERMO
        GT_SCROLLER
        GT_STATUS
        GT_XY_GRAPH
    End Enum
    Enum GaugeStyle
        GS_CYAN
        GS_WHITE
        GS_BLUE
        GS_BLACK
        GS_RED
        GS_BLUE_SHORT
        GS_USER
    End Enum
    ''' <summary>
    ''' The implicit numbering makes position the property id sent to DD_Set_Prop and DD_Get_Prop,
    ''' so inserting a member shifts every later id.
    ''' </summary>
    Enum GaugeProp
        GP_KEY
        GP_KEY1
        GP_KEY2
        GP_KEY3
        GP_KEY4
        GP_KEY5
        GP_COLOR0
        GP_COLOR1
        GP_COLOR2
        GP_COLOR3
        GP_COLOR4
        GP_COLOR5
        GP_DECS
        GP_TYPE
        GP_STYLE
        GP_SUBTYPE
        GP_SHOW_BOX
        GP_HIGHLIGHT
        GP_MIN_X
        GP_MAX_X
        GP_MIN_BOUND
        GP_MAX_BOUND
        GP_MIN_WARNING
        GP_MAX_WARNING
        GP_PEAK_X
        GP_PEAK_Y
        GP_DO_NOT_MOVE
    End Enum
    ''' <summary>
    ''' These alias GaugeProp ids: DP_RANGE is 19, DP_STYLE 14, DP_BORDER 16.
    ''' </summary>
    Enum DialProp
        DP_RANGE = GaugeProp.GP_MAX_X
        DP_STYLE = GaugeProp.GP_STYLE
        DP_BORDER = GaugeProp.GP_SHOW_BOX
    End Enum
End Module
