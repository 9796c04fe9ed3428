/* Stand-in for the maker's Windows DLL GPRFunctionF6, written from its caller (004 GpsManager):
 * only OpenFile, CloseFile and GetGPSSweep, which list the sweeps of a DT B-scan file whose marker
 * code is 7 (a GPS fix). The DT layout is shared with the GredDXIF6 stand-in (dtfile.h). */
#include <stdint.h>
#include <stdio.h>
#include "dtfile.h"

static FILE *dt_fp;

void CloseFile(void)
{
    if (dt_fp)
        fclose(dt_fp);
    dt_fp = NULL;
}

void OpenFile(const char *name, int32_t len)
{
    char path[4096];

    (void)len;
    CloseFile();
    dt_copy_path(path, sizeof path, name);
    dt_fp = fopen(path, "rb");
}

/* In: n = room in Sweep. Out: n = how many sweeps carry marker 7, and their 1-based numbers. */
void GetGPSSweep(int32_t *n, int32_t *Sweep)
{
    dt_header h;
    int32_t cap = *n, count = 0, i;
    int c;

    *n = 0;
    if (!dt_fp || dt_read_header(dt_fp, &h) != 0)
        return;
    fseek(dt_fp, dt_markers_offset(), SEEK_SET);
    for (i = 1; i <= h.campx && count < cap; i++) {
        if ((c = fgetc(dt_fp)) == EOF)
            break;
        if (c == 7)
            Sweep[count++] = i;
    }
    *n = count;
}
