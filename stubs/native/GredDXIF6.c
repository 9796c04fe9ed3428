/* Stand-in for the maker's Windows DLL GredDXIF6 (file formats and sample conversions), written
 * from its callers in 001, 004 and 005. Only the entry points the code calls:
 * SetName, SetInvertedPath, WriteFileDT, WriteFileDTMkrs, WriteHeaderDT, LoadDataDTFromZero,
 * LoadMarkersFromDT, WriteDataHD3File, LoadFromHD3File (DT and HD3 B-scan files);
 * OpenInFileScan, ReadHeaderScan, ReadLineScan, CloseInFileScan (raw .scan acquisition files as
 * written by 001 DXI_Out and 005 DXIScan); ConvInt2ToReal, ConvRealToInt2, VMaxInt2.
 * The DT layout is in dtfile.h. Array arguments point at the first element to use; sweep
 * numbers are 1-based. */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <math.h>
#include "dtfile.h"

#define PATH_SIZE 4096

static char current_name[PATH_SIZE];
static int pending_inverted;

/* The file the next DT/HD3 call works on. Clears a pending SetInvertedPath. */
void SetName(const char *name, int32_t len)
{
    (void)len;
    dt_copy_path(current_name, sizeof current_name, name);
    pending_inverted = 0;
}

/* The next DT write records the inverted direction. */
void SetInvertedPath(void)
{
    pending_inverted = 1;
}

/* Callers pass the Tx and Rx positions as (Y, X): the first of each pair is the Y. */
static void write_dt(int32_t *CampX, int32_t *CampY, float *XTx, float *YTx, float *XRx, float *YRx,
                     float *FreqTx, float *AlphaTx, float *AlphaRx, float *TCoord, float *LCoord,
                     float *XOffset, float *TSoil, int32_t *IdSwat, int32_t *IdScan, int32_t *IdChannel,
                     float *PropVel, float *XCell, float *YTimeCell, float *AD_Offset,
                     const uint8_t *Markers, const float *Values)
{
    dt_header h;
    FILE *fp;
    int32_t i;

    h.campx = *CampX;
    h.campy = *CampY;
    h.tx_x = *YTx;
    h.tx_y = *XTx;
    h.rx_x = *YRx;
    h.rx_y = *XRx;
    h.freq_tx = *FreqTx;
    h.alpha_tx = *AlphaTx;
    h.alpha_rx = *AlphaRx;
    h.tcoord = *TCoord;
    h.lcoord = *LCoord;
    h.xoffset = *XOffset;
    h.tsoil = *TSoil;
    h.id_swat = *IdSwat;
    h.id_scan = *IdScan;
    h.id_channel = *IdChannel;
    h.prop_vel = *PropVel;
    h.xcell = *XCell;
    h.ytime_cell = *YTimeCell;
    h.ad_offset = *AD_Offset;
    h.inverted = pending_inverted;

    fp = fopen(current_name, "wb");
    if (!fp)
        return;
    dt_write_header(fp, &h);
    for (i = 0; i < h.campx; i++)
        fputc(Markers ? Markers[i] : 0, fp);
    for (i = 0; i < h.campx; i++) {
        unsigned char b[4];
        int32_t j;
        for (j = 0; j < h.campy; j++) {
            dt_putf(b, Values[(long)i * h.campy + j]);
            fwrite(b, 1, 4, fp);
        }
    }
    fclose(fp);
}

void WriteFileDT(int32_t *CampX, int32_t *CampY, float *XTx, float *YTx, float *XRx, float *YRx,
                 float *FreqTx, float *AlphaTx, float *AlphaRx, float *TCoord, float *LCoord,
                 float *XOffset, float *TSoil, int32_t *IdSwat, int32_t *IdScan, int32_t *IdChannel,
                 float *PropVel, float *XCell, float *YTimeCell, float *AD_Offset, float *Values)
{
    write_dt(CampX, CampY, XTx, YTx, XRx, YRx, FreqTx, AlphaTx, AlphaRx, TCoord, LCoord, XOffset,
             TSoil, IdSwat, IdScan, IdChannel, PropVel, XCell, YTimeCell, AD_Offset, NULL, Values);
}

void WriteFileDTMkrs(int32_t *CampX, int32_t *CampY, float *XTx, float *YTx, float *XRx, float *YRx,
                     float *FreqTx, float *AlphaTx, float *AlphaRx, float *TCoord, float *LCoord,
                     float *XOffset, float *TSoil, int32_t *IdSwat, int32_t *IdScan, int32_t *IdChannel,
                     float *PropVel, float *XCell, float *YTimeCell, float *AD_Offset,
                     uint8_t *Markers, float *Values)
{
    write_dt(CampX, CampY, XTx, YTx, XRx, YRx, FreqTx, AlphaTx, AlphaRx, TCoord, LCoord, XOffset,
             TSoil, IdSwat, IdScan, IdChannel, PropVel, XCell, YTimeCell, AD_Offset, Markers, Values);
}

/* Prints f with the fewest digits that read back as the same float, '.' as decimal point. */
static void put_float(FILE *out, float f)
{
    char buf[64];
    int p;
    for (p = 6; p <= 9; p++) {
        snprintf(buf, sizeof buf, "%.*G", p, (double)f);
        if (strtof(buf, NULL) == f)
            break;
    }
    fputs(buf, out);
}

/* Writes <dir>/<name>.HDR_<last two characters of the extension> from the DT header of the file,
 * in the tagged text form 004's GetHeader reads. A file that is no DT file gets no header. */
void WriteHeaderDT(const char *name, int32_t len)
{
    char path[PATH_SIZE], out_name[PATH_SIZE + 8];
    const char *base, *dot, *ext;
    size_t ext_len;
    dt_header h;
    FILE *fp, *out;
    uint8_t *mk;
    int32_t i;

    (void)len;
    dt_copy_path(path, sizeof path, name);
    fp = fopen(path, "rb");
    if (!fp)
        return;
    if (dt_read_header(fp, &h) != 0) {
        fclose(fp);
        return;
    }
    mk = calloc(h.campx > 0 ? h.campx : 1, 1);
    fseek(fp, dt_markers_offset(), SEEK_SET);
    if (fread(mk, 1, h.campx, fp) != (size_t)h.campx) { /* a short file has no more markers */ }
    fclose(fp);

    base = strrchr(path, '/');
    base = base ? base + 1 : path;
    dot = strrchr(base, '.');
    ext = dot ? dot + 1 : base + strlen(base);
    ext_len = strlen(ext);
    snprintf(out_name, sizeof out_name, "%.*sHDR_%s", (int)(dot ? dot + 1 - path : (long)strlen(path)),
             path, ext_len > 2 ? ext + ext_len - 2 : ext);

    out = fopen(out_name, "w");
    if (!out) {
        free(mk);
        return;
    }
    fprintf(out, "<VERSION>\r\n1\r\n");
    fprintf(out, "<CAMP>\r\n%d,%d\r\n", h.campx, h.campy);
    fprintf(out, "<X_CELL>\r\n"); put_float(out, h.xcell); fprintf(out, "\r\n");
    fprintf(out, "<Y_TIME_CELL>\r\n"); put_float(out, h.ytime_cell); fprintf(out, "\r\n");
    fprintf(out, "<PROP_VEL>\r\n"); put_float(out, h.prop_vel); fprintf(out, "\r\n");
    fprintf(out, "<T_SOIL_SAMPLE>\r\n"); put_float(out, h.tsoil); fprintf(out, "\r\n");
    fprintf(out, "<ID_SWAT>\r\n%d\r\n", h.id_swat);
    fprintf(out, "<ID_SCAN>\r\n%d\r\n", h.id_scan);
    fprintf(out, "<ID_CHANNEL>\r\n%d\r\n", h.id_channel);
    fprintf(out, "<X_OFFSET>\r\n"); put_float(out, h.xoffset); fprintf(out, "\r\n");
    /* The reference coordinate is the transverse one for T profiles, the longitudinal one else. */
    fprintf(out, "<REF_COORD>\r\n");
    put_float(out, (*base == 'T' || *base == 't') ? h.tcoord : h.lcoord);
    fprintf(out, "\r\n");
    /* Id, X, Y, Alpha, Freq: one Tx/Rx pair per channel, so the ids are the channel's. */
    fprintf(out, "<TX>\r\n%d,", h.id_channel);
    put_float(out, h.tx_x); fputc(',', out); put_float(out, h.tx_y); fputc(',', out);
    put_float(out, h.alpha_tx); fputc(',', out); put_float(out, h.freq_tx); fprintf(out, "\r\n");
    fprintf(out, "<RX>\r\n%d,", h.id_channel);
    put_float(out, h.rx_x); fputc(',', out); put_float(out, h.rx_y); fputc(',', out);
    put_float(out, h.alpha_rx); fputc(',', out); put_float(out, h.freq_tx); fprintf(out, "\r\n");
    fprintf(out, "<AD_OFFSET>\r\n"); put_float(out, h.ad_offset); fprintf(out, "\r\n");
    fprintf(out, "<N_REC_DATA>\r\n%d\r\n", h.campx);
    for (i = 0; i < h.campx; i++)
        if (mk[i] != 0)
            fprintf(out, "<MARKER>\r\n%d,%d\r\n", i + 1, mk[i]);
    if (h.inverted)
        fprintf(out, "<INVERTED_DIRECTION>\r\n");
    fclose(out);
    free(mk);
}

/* Sweeps Sw1..Sw2 of the current DT file into Val, at most Cap values. */
void LoadDataDTFromZero(int32_t *Sw1, int32_t *Sw2, float *Val, int32_t *Cap)
{
    dt_header h;
    FILE *fp = fopen(current_name, "rb");
    long n, k;
    int32_t first, last;

    if (!fp)
        return;
    if (dt_read_header(fp, &h) == 0) {
        first = *Sw1 < 1 ? 1 : *Sw1;
        last = *Sw2 > h.campx ? h.campx : *Sw2;
        n = last >= first ? (long)(last - first + 1) * h.campy : 0;
        if (n > *Cap)
            n = *Cap;
        fseek(fp, dt_data_offset(&h) + (long)(first - 1) * h.campy * 4, SEEK_SET);
        for (k = 0; k < n; k++) {
            unsigned char b[4];
            if (fread(b, 1, 4, fp) != 4)
                break;
            Val[k] = dt_getf(b);
        }
    }
    fclose(fp);
}

/* The first n marker bytes of the current DT file; zeros past its sweeps or without a file. */
void LoadMarkersFromDT(uint8_t *Mkr, int32_t *n)
{
    dt_header h;
    FILE *fp = fopen(current_name, "rb");
    int32_t have = 0;

    if (*n > 0)
        memset(Mkr, 0, *n);
    if (!fp)
        return;
    if (dt_read_header(fp, &h) == 0) {
        have = h.campx < *n ? h.campx : *n;
        fseek(fp, dt_markers_offset(), SEEK_SET);
        if (fread(Mkr, 1, have, fp) != (size_t)have) { /* the rest stays zero */ }
    }
    fclose(fp);
}

/* HD3 (.Vxx) files: the bare CampX*CampY float matrix, little-endian. */
void WriteDataHD3File(int32_t *CampX, int32_t *CampY, float *Mat)
{
    FILE *fp = fopen(current_name, "wb");
    long n = (long)*CampX * *CampY, k;
    unsigned char b[4];

    if (!fp)
        return;
    for (k = 0; k < n; k++) {
        dt_putf(b, Mat[k]);
        fwrite(b, 1, 4, fp);
    }
    fclose(fp);
}

void LoadFromHD3File(int32_t *CampX, int32_t *CampY, float *Mat)
{
    FILE *fp = fopen(current_name, "rb");
    long n = (long)*CampX * *CampY, k;
    unsigned char b[4];

    if (!fp)
        return;
    for (k = 0; k < n; k++) {
        if (fread(b, 1, 4, fp) != 4)
            break;
        Mat[k] = dt_getf(b);
    }
    fclose(fp);
}

/* ---- raw .scan files ----
 * Header: "VH01", then from byte 4 to 281 tagged fields "SW" i16, "SC" i16, "CF" 256 bytes,
 * "TY" i16 bytes per sample, "NC" i16 channels, "NP" i16 steps; then NC records "CH" i16 id,
 * i16 samples, i32 first sweep, i32 last sweep, and NP records "PR" + 128 bytes. Then sweep
 * records "D<code>", i16 channel, i32 wheel, i32 clock, samples of TY bytes. */

typedef struct {
    int id, samples, sweep_min, sweep_max;
} scan_channel;

static FILE *scan_fp;
static int scan_campy, scan_version, scan_bytes, scan_nch, scan_nrec;
static scan_channel *scan_ch;

static int16_t get16(const unsigned char *p) { return (int16_t)(p[0] | p[1] << 8); }

static int scan_samples(int id)
{
    int i;
    for (i = 0; i < scan_nch; i++)
        if (scan_ch[i].id == id)
            return scan_ch[i].samples;
    return -1;
}

void CloseInFileScan(void)
{
    if (scan_fp)
        fclose(scan_fp);
    scan_fp = NULL;
    free(scan_ch);
    scan_ch = NULL;
    scan_nch = 0;
}

/* Reads the next sweep record into the arguments; 0 at the end of the records. */
static int scan_next(int *id, int *code, int32_t *wheel, int32_t *clock, int16_t *buf, int cap)
{
    unsigned char r[12], s[2];
    int ns, k;

    if (fread(r, 1, 12, scan_fp) != 12 || r[0] != 'D')
        return 0;
    /* DXI_Out and 005 write the code as a digit ("D0"/"D1"), 001's acquisition as its byte */
    *code = r[1] >= '0' && r[1] <= '9' ? r[1] - '0' : r[1];
    *id = get16(r + 2);
    *wheel = (int32_t)dt_get32(r + 4);
    *clock = (int32_t)dt_get32(r + 8);
    ns = scan_samples(*id);
    if (ns < 0)
        return 0;
    for (k = 0; k < ns; k++) {
        if (fread(s, 1, scan_bytes, scan_fp) != (size_t)scan_bytes)
            return 0;
        if (buf && k < cap)
            buf[k] = scan_bytes == 2 ? get16(s) : (int16_t)(int8_t)s[0];
    }
    return 1;
}

/* Opens a .scan file; CampY is the most samples ReadLineScan copies. Returns 1 when open. */
int32_t OpenInFileScan(int32_t *CampY, const char *name, int32_t len)
{
    char path[PATH_SIZE];
    unsigned char h[282], c[14];
    int i, np = 0, id, code;
    long data_start;
    int32_t wheel, clock;

    (void)len;
    CloseInFileScan();
    dt_copy_path(path, sizeof path, name);
    scan_fp = fopen(path, "rb");
    if (!scan_fp)
        return 0;
    scan_campy = *CampY;
    scan_bytes = 2;
    if (fread(h, 1, 282, scan_fp) != 282 || memcmp(h, "VH", 2) != 0) {
        CloseInFileScan();
        return 0;
    }
    scan_version = (h[2] - '0') * 10 + (h[3] - '0'); /* "VH01" is version 1 */
    i = 4;
    while (i < 281) {
        const unsigned char *t = h + i;
        i += 2;
        if (!memcmp(t, "SW", 2) || !memcmp(t, "SC", 2)) i += 2;
        else if (!memcmp(t, "CF", 2)) i += 256;
        else if (!memcmp(t, "TY", 2)) { scan_bytes = get16(h + i) == 1 ? 1 : 2; i += 2; }
        else if (!memcmp(t, "NC", 2)) { scan_nch = get16(h + i); i += 2; }
        else if (!memcmp(t, "NP", 2)) { np = get16(h + i); i += 2; }
    }
    if (scan_nch < 0)
        scan_nch = 0;
    scan_ch = calloc(scan_nch > 0 ? scan_nch : 1, sizeof *scan_ch);
    for (i = 0; i < scan_nch; i++) {
        if (fread(c, 1, 14, scan_fp) != 14) {
            CloseInFileScan();
            return 0;
        }
        scan_ch[i].id = get16(c + 2);
        scan_ch[i].samples = get16(c + 4);
        scan_ch[i].sweep_min = (int32_t)dt_get32(c + 6);
        scan_ch[i].sweep_max = (int32_t)dt_get32(c + 10);
    }
    fseek(scan_fp, (long)np * 130, SEEK_CUR);
    data_start = ftell(scan_fp);
    /* Count the sweep records, then come back to the first. */
    scan_nrec = 0;
    while (scan_next(&id, &code, &wheel, &clock, NULL, 0))
        scan_nrec++;
    fseek(scan_fp, data_start, SEEK_SET);
    return 1;
}

/* Version of the file, number of sweep records, and Code[0] = channels, then per channel its
 * id, first and last sweep. */
void ReadHeaderScan(int32_t *Version, int32_t *NRec, int32_t *Code)
{
    int i;

    if (!scan_fp) {
        *Version = 0;
        *NRec = 0;
        Code[0] = 0;
        return;
    }
    *Version = scan_version;
    *NRec = scan_nrec;
    Code[0] = scan_nch;
    for (i = 0; i < scan_nch; i++) {
        Code[1 + 3 * i] = scan_ch[i].id;
        Code[2 + 3 * i] = scan_ch[i].sweep_min;
        Code[3 + 3 * i] = scan_ch[i].sweep_max;
    }
}

/* The next sweep record: channel, code (the digit of "D0"/"D1", or the byte after "D"), time (clock * 1e-5 s), wheel
 * counter and at most CampY samples. NRec becomes -1 at the end of the records. */
void ReadLineScan(int32_t *NRec, int32_t *IdChannel, int32_t *Code, float *Time, int32_t *Wheel, int16_t *Buf)
{
    int id, code;
    int32_t wheel, clock;

    if (!scan_fp || !scan_next(&id, &code, &wheel, &clock, Buf, scan_campy)) {
        *NRec = -1;
        return;
    }
    *IdChannel = id;
    *Code = code;
    *Time = (float)(clock * 1e-5);
    *Wheel = wheel;
}

/* ---- sample conversions: 32768 counts are 10.0 ---- */

void ConvInt2ToReal(int32_t *n, int16_t *J, float *V)
{
    int32_t i;
    for (i = 0; i < *n; i++)
        V[i] = J[i] * 10.0f / 32768.0f;
}

void ConvRealToInt2(int32_t *n, int16_t *J, float *V)
{
    int32_t i;
    for (i = 0; i < *n; i++) {
        double d = floor(V[i] * 3276.8 + 0.5);
        J[i] = (int16_t)(d > 32767 ? 32767 : d < -32768 ? -32768 : d);
    }
}

void VMaxInt2(int16_t *Max, int32_t *n, int16_t *J)
{
    int32_t i;
    int16_t m = *n > 0 ? J[0] : 0;
    for (i = 1; i < *n; i++)
        if (J[i] > m)
            m = J[i];
    *Max = m;
}
