/*
 * Stand-in for the GPU: NVGPU_DLL.dll, the graphics driver's overclock library that HkeyTray
 * loads with LoadLibrary and calls through GetProcAddress (winapi.c hands these exports out).
 * One GPU, with fixed name, ranges, device ID and base clock; it keeps the core and memory
 * offsets and the lock frequency it is given, in the nvgpu_* variables below.
 */
#include <stdint.h>
#include <string.h>

typedef uint16_t wchar16;

int nvgpu_core_offset, nvgpu_memory_offset, nvgpu_lock_khz;
static const wchar16 name[] = { 'S','t','a','n','d','-','i','n',' ','G','P','U', 0 };

int InitGPU_API(void) { return 0; }
int Get_GPU_TotalNumber(void) { return 1; }
const wchar16 *Get_GPU_name(void) { return name; }
int Get_GPU_Overclock_Max(void) { return 200; }
int Get_GPU_Overclock_range(void) { return 200; }
int Get_GPU_Overclock_rangeMax(void) { return 200; }
int Get_GPU_Overclock_rangeMin(void) { return -100; }
int Get_Memory_range(void) { return 500; }
int Get_Memory_range_max(void) { return 500; }
int Get_Memory_range_min(void) { return -200; }
int Get_NVDeviceID(int number) { return number == 0 ? 0x2520 : 0; }
int Get_GPU_Base_Clock(void) { return 1283; }
int Set_GPU_Number(int number) { return number == 0 ? 0 : -1; }
int Set_CoreOC(int index, int offset) { if (index != 0) return -1; nvgpu_core_offset = offset; return 0; }
int Set_MEMOC(int index, int offset) { if (index != 0) return -1; nvgpu_memory_offset = offset; return 0; }
void Lock_Frequency(int index, int khz) { if (index == 0) nvgpu_lock_khz = khz; }

static const struct { const char *name; void *function; } exports[] = {
    { "InitGPU_API", InitGPU_API }, { "Get_GPU_TotalNumber", Get_GPU_TotalNumber },
    { "Get_GPU_name", Get_GPU_name }, { "Get_GPU_Overclock_Max", Get_GPU_Overclock_Max },
    { "Get_GPU_Overclock_range", Get_GPU_Overclock_range },
    { "Get_GPU_Overclock_rangeMax", Get_GPU_Overclock_rangeMax },
    { "Get_GPU_Overclock_rangeMin", Get_GPU_Overclock_rangeMin },
    { "Get_Memory_range", Get_Memory_range }, { "Get_Memory_range_max", Get_Memory_range_max },
    { "Get_Memory_range_min", Get_Memory_range_min }, { "Get_NVDeviceID", Get_NVDeviceID },
    { "Get_GPU_Base_Clock", Get_GPU_Base_Clock }, { "Set_GPU_Number", Set_GPU_Number },
    { "Set_CoreOC", Set_CoreOC }, { "Set_MEMOC", Set_MEMOC }, { "Lock_Frequency", Lock_Frequency },
};

/* The export of that name, or NULL (GetProcAddress on the library's handle). */
void *nvgpu_export(const char *export_name)
{
    for (size_t i = 0; i < sizeof exports / sizeof exports[0]; i++)
        if (strcmp(exports[i].name, export_name) == 0) return exports[i].function;
    return NULL;
}
