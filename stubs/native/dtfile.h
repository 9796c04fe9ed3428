/* The DT B-scan file layout shared by the stand-ins for GredDXIF6 (which writes and reads it)
 * and GPRFunctionF6 (which reads its markers). The layout is the stand-ins' own; no managed code
 * reads it. Little-endian throughout:
 *   bytes 0..3    "GDT1"
 *   int32         CampX (sweeps), CampY (samples per sweep)
 *   float32       TxX, TxY, RxX, RxY, FreqTx, AlphaTx, AlphaRx, TCoord, LCoord, XOffset, TSoil
 *   int32         IdSwat, IdScan, IdChannel
 *   float32       PropVel, XCell, YTimeCell, AD_Offset
 *   int32         inverted direction (0 or 1)
 *   zero padding up to DT_HEADER_SIZE bytes
 *   CampX bytes   marker code of each sweep (0 = none)
 *   CampX*CampY   float32 samples, sweep after sweep
 */
#ifndef DTFILE_H
#define DTFILE_H

#include <stdint.h>
#include <stdio.h>
#include <string.h>

#define DT_MAGIC "GDT1"
#define DT_HEADER_SIZE 128

typedef struct {
    int32_t campx, campy;
    float tx_x, tx_y, rx_x, rx_y, freq_tx, alpha_tx, alpha_rx, tcoord, lcoord, xoffset, tsoil;
    int32_t id_swat, id_scan, id_channel;
    float prop_vel, xcell, ytime_cell, ad_offset;
    int32_t inverted;
} dt_header;

static inline void dt_put32(unsigned char *p, uint32_t v)
{
    p[0] = v & 0xff; p[1] = (v >> 8) & 0xff; p[2] = (v >> 16) & 0xff; p[3] = v >> 24;
}

static inline uint32_t dt_get32(const unsigned char *p)
{
    return p[0] | (uint32_t)p[1] << 8 | (uint32_t)p[2] << 16 | (uint32_t)p[3] << 24;
}

static inline void dt_putf(unsigned char *p, float f)
{
    uint32_t v;
    memcpy(&v, &f, 4);
    dt_put32(p, v);
}

static inline float dt_getf(const unsigned char *p)
{
    uint32_t v = dt_get32(p);
    float f;
    memcpy(&f, &v, 4);
    return f;
}

/* The header fields in file order: 'i' int32, 'f' float32. */
#define DT_FIELDS "iifffffffffffiiiffffi"

static inline void *dt_field(dt_header *h, int k)
{
    void *f[] = { &h->campx, &h->campy, &h->tx_x, &h->tx_y, &h->rx_x, &h->rx_y, &h->freq_tx,
                  &h->alpha_tx, &h->alpha_rx, &h->tcoord, &h->lcoord, &h->xoffset, &h->tsoil,
                  &h->id_swat, &h->id_scan, &h->id_channel, &h->prop_vel, &h->xcell,
                  &h->ytime_cell, &h->ad_offset, &h->inverted };
    return f[k];
}

static inline int dt_write_header(FILE *fp, dt_header *h)
{
    unsigned char b[DT_HEADER_SIZE] = { 0 };
    int k;
    memcpy(b, DT_MAGIC, 4);
    for (k = 0; DT_FIELDS[k]; k++) {
        if (DT_FIELDS[k] == 'i')
            dt_put32(b + 4 + 4 * k, (uint32_t)*(int32_t *)dt_field(h, k));
        else
            dt_putf(b + 4 + 4 * k, *(float *)dt_field(h, k));
    }
    return fwrite(b, 1, DT_HEADER_SIZE, fp) == DT_HEADER_SIZE ? 0 : -1;
}

/* Reads the header at the start of fp; -1 when fp does not hold a DT file. */
static inline int dt_read_header(FILE *fp, dt_header *h)
{
    unsigned char b[DT_HEADER_SIZE];
    int k;
    if (fseek(fp, 0, SEEK_SET) != 0 || fread(b, 1, DT_HEADER_SIZE, fp) != DT_HEADER_SIZE
        || memcmp(b, DT_MAGIC, 4) != 0)
        return -1;
    for (k = 0; DT_FIELDS[k]; k++) {
        if (DT_FIELDS[k] == 'i')
            *(int32_t *)dt_field(h, k) = (int32_t)dt_get32(b + 4 + 4 * k);
        else
            *(float *)dt_field(h, k) = dt_getf(b + 4 + 4 * k);
    }
    if (h->campx < 0 || h->campy < 0)
        return -1;
    return 0;
}

/* Offset of the marker bytes and of the first sample. */
static inline long dt_markers_offset(void) { return DT_HEADER_SIZE; }
static inline long dt_data_offset(const dt_header *h) { return DT_HEADER_SIZE + (long)h->campx; }

/* Copies a path given by the managed code, mapping '\' to '/'. */
static inline void dt_copy_path(char *dst, size_t size, const char *src)
{
    size_t i;
    for (i = 0; src[i] && i + 1 < size; i++)
        dst[i] = src[i] == '\\' ? '/' : src[i];
    dst[i] = 0;
}

#endif
