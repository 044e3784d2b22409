/* Stand-in for Windows' dwmapi.dll (the Desktop Window Manager), built as libdwmapi.so.
 * Glass.vb calls it when Environment.OSVersion's major version is 6 or more, which under
 * Mono is the Linux kernel's. Composition is on when DWM_COMPOSITION is 1, off otherwise. */
#include <stdlib.h>
#include <string.h>

int DwmIsCompositionEnabled(int *enabled)
{
    const char *value = getenv("DWM_COMPOSITION");
    *enabled = value != NULL && strcmp(value, "1") == 0;
    return 0;
}

int DwmExtendFrameIntoClientArea(void *hwnd, const void *margins)
{
    (void)hwnd;
    (void)margins;
    return 0;
}
