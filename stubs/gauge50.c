/*
 * Stand-in for GAUGE50.dll, the gauge renderer that src/GAUGE_DLL.vb declares.
 * Built by src/TestComms.vbproj as libGAUGE50.so and mapped by src/App.config.
 * It draws nothing: it keeps the window, type, values, texts and properties it is given,
 * and DD_Get_Prop returns a property as it was set.
 */
#include <string.h>

#define MAX_GAUGES 16
#define MAX_PROPS 64
#define MAX_VALUES 8

static struct {
    int hwnd, type;
    float value[MAX_VALUES];
    float prop[MAX_PROPS];
    char text[64], units[16];
} gauge[MAX_GAUGES];

static int valid(short id) { return id >= 0 && id < MAX_GAUGES; }

int DD_Set_HWND(short id, int hwnd, int type)
{
    if (!valid(id)) return 0;
    gauge[id].hwnd = hwnd;
    gauge[id].type = type;
    return 1;
}

int DD_Set_Type(short id, int type)
{
    if (!valid(id)) return 0;
    gauge[id].type = type;
    return 1;
}

int DD_Set_Value(short id, float v, int index)
{
    if (!valid(id) || index < 0 || index >= MAX_VALUES) return 0;
    gauge[id].value[index] = v;
    return 1;
}

int DD_Set_Text(short id, const char *text, const char *units)
{
    if (!valid(id)) return 0;
    strncpy(gauge[id].text, text ? text : "", sizeof gauge[id].text - 1);
    strncpy(gauge[id].units, units ? units : "", sizeof gauge[id].units - 1);
    return 1;
}

int DD_Set_Prop(short id, short prop, float v)
{
    if (!valid(id) || prop < 0 || prop >= MAX_PROPS) return 0;
    gauge[id].prop[prop] = v;
    return 1;
}

float DD_Get_Prop(short id, short prop)
{
    if (!valid(id) || prop < 0 || prop >= MAX_PROPS) return 0;
    return gauge[id].prop[prop];
}
