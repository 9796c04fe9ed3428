/*
 * Stand-in for the maker's Windows DLL GredProcesKernelF6 (also loaded as GredProcesKernelF6_new /
 * GredProcesKernelF6_New; one library, so the migration mask and its parameters are shared).
 * Only the entry points the VB code calls, written from those callers: band-pass / band-stop FIR,
 * Hilbert envelope, user taps, running means, soil-sample alignment, shifts, resampling, STC gains,
 * the diffraction-hyperbola mask and a plain diffraction-stack migration, layer maxima, thresholds.
 * Every argument arrives by reference; arrays are pointers to element 1 of a 1-based VB array, and
 * sample/sweep indices passed in or out are 1-based.
 */
#include <stdint.h>
#include <stdlib.h>
#include <string.h>
#include <math.h>

#define C0 2.99792458e8

/* ---------- shared state ---------- */
static float g_hant = 0.0f;      /* antenna height above ground (m) */
static float g_epsi = 9.0f;      /* relative permittivity of the soil */
static int32_t *g_mask = NULL;   /* g_mask[(j-1)*g_wnd + (k-1)]: sample of hyperbola apex j at offset k */
static int g_wnd = 0, g_campy = 0;
static float g_mask_xcell = 0.0f;
static int32_t g_taps[17];

static int imin(int a, int b) { return a < b ? a : b; }
static int imax(int a, int b) { return a > b ? a : b; }

/* ---------- migration mask ---------- */

/* One-way time from an antenna at height h, horizontal distance d from a point at depth z. */
static double leg_time(double d, double z, double h, double vs)
{
    if (h <= 0.0) return sqrt(d * d + z * z) / vs;
    /* Fermat: minimise over u, the horizontal distance covered in air (convex in u). */
    double a = 0.0, b = d;
    for (int it = 0; it < 60 && b - a > 1e-6; it++) {
        double u1 = a + (b - a) * 0.381966, u2 = a + (b - a) * 0.618034;
        double f1 = sqrt(h * h + u1 * u1) / C0 + sqrt(z * z + (d - u1) * (d - u1)) / vs;
        double f2 = sqrt(h * h + u2 * u2) / C0 + sqrt(z * z + (d - u2) * (d - u2)) / vs;
        if (f1 < f2) b = u2; else a = u1;
    }
    double u = 0.5 * (a + b);
    return sqrt(h * h + u * u) / C0 + sqrt(z * z + (d - u) * (d - u)) / vs;
}

/* Two-way time Tx -> point (lateral offset x along the profile, depth z) -> Rx.
 * ax/cy: Rx - Tx separation along / across the profile; antennas centred on the trace. */
static double path_time(double x, double z, double ax, double cy, double h, double vs)
{
    double d_tx = hypot(x + ax / 2.0, cy / 2.0), d_rx = hypot(x - ax / 2.0, cy / 2.0);
    return leg_time(d_tx, z, h, vs) + leg_time(d_rx, z, h, vs);
}

void ComputeMask(int32_t *Wnd, int32_t *IdxY0, int32_t *CampY, float *DBistatic, float *PropVel,
                 float *XCell, float *YCell, float *YTimeCell, float *XTx, float *YTx,
                 float *XRx, float *YRx)
{
    int wnd = imax(*Wnd, 1), campy = imax(*CampY, 1), y0 = *IdxY0;
    double vs = *PropVel > 0 ? *PropVel : C0 / sqrt(g_epsi > 1 ? g_epsi : 1.0);
    double dt = *YTimeCell > 0 ? *YTimeCell : 2.0 * *YCell / vs;
    double h = g_hant > 0 ? g_hant : 0.0;
    double ax, cy;
    if (*DBistatic > 0) { ax = *DBistatic; cy = 0.0; }
    else { ax = *XRx - *XTx; cy = *YRx - *YTx; }

    free(g_mask);
    g_mask = malloc(sizeof(int32_t) * (size_t)wnd * campy);
    g_wnd = wnd; g_campy = campy; g_mask_xcell = *XCell;
    double tref = path_time(0, 0, ax, cy, h, vs);    /* surface reflection = sample IdxY0 */

    for (int j = 1; j <= campy; j++) {
        double t0 = (j - y0) * dt, z = 0.0;
        if (t0 > 0) {                                 /* depth of the apex: bisection on T(0,z) */
            double lo = 0.0, hi = vs * t0 + 1.0;
            for (int it = 0; it < 60; it++) {
                double mid = 0.5 * (lo + hi);
                if (path_time(0, mid, ax, cy, h, vs) - tref < t0) lo = mid; else hi = mid;
            }
            z = 0.5 * (lo + hi);
        }
        double tapex = path_time(0, z, ax, cy, h, vs);
        for (int k = 1; k <= wnd; k++) {
            double t = path_time(k * (double)*XCell, z, ax, cy, h, vs);
            g_mask[(size_t)(j - 1) * wnd + k - 1] = j + (int)lround((t - tapex) / dt);
        }
    }
}

/* Sample index of the hyperbola with apex j at offset k (k = 0: the apex itself); 0 if unknown. */
static int mask_at(int j, int k)
{
    if (k == 0) return j;
    if (!g_mask || j < 1 || j > g_campy || k < 1 || k > g_wnd) return 0;
    return g_mask[(size_t)(j - 1) * g_wnd + k - 1];
}

static int mask_k(float dx)
{
    if (g_mask_xcell <= 0) return 0;
    return (int)lround(fabs(dx) / g_mask_xcell);
}

void GetMask(int32_t *IdSample, int32_t *n, int32_t *Hyp)
{
    int j = imin(imax(*IdSample, 1), g_campy > 0 ? g_campy : 1);
    for (int k = 1; k <= *n; k++) {
        int v = g_mask ? mask_at(j, imin(k, g_wnd)) : j;
        if (g_campy > 0) v = imin(imax(v, 1), g_campy);
        Hyp[k - 1] = v;
    }
}

void SetMigrParameters(float *HAntenna, float *Epsi)
{
    g_hant = *HAntenna;
    g_epsi = *Epsi;
}

/* Acc[j] += In[hyperbola of apex j at lateral distance |DX|], j = Id1..Id2. */
void MigrationTDStep(int32_t *CampY, int32_t *Id1, int32_t *Id2, float *DX, float *In, float *Acc)
{
    int n = *CampY, k = mask_k(*DX);
    if (k > g_wnd) return;
    for (int j = imax(*Id1, 1); j <= imin(*Id2, n); j++) {
        int s = mask_at(j, k);
        if (s >= 1 && s <= n) Acc[j - 1] += In[s - 1];
    }
}

/* Out[j] = sum over channels of Mat[ch][hyperbola of apex j at |Xarr[ch] - X0|]. */
void MigrationTDAll(int32_t *NCh, int32_t *CampY, int32_t *Id1, int32_t *Id2, float *X0,
                    float *Xarr, float *Mat, float *Out)
{
    int n = *CampY;
    for (int j = 1; j <= n; j++) Out[j - 1] = 0.0f;
    for (int ch = 1; ch <= *NCh; ch++) {
        int k = mask_k(Xarr[ch - 1] - *X0);
        if (k > g_wnd) continue;
        const float *col = Mat + (size_t)(ch - 1) * n;
        for (int j = imax(*Id1, 1); j <= imin(*Id2, n); j++) {
            int s = mask_at(j, k);
            if (s >= 1 && s <= n) Out[j - 1] += col[s - 1];
        }
    }
}

/* Diffraction stack of sweep IdSweep: mean of the traces within the mask window along the
 * hyperbola of each apex; written into column IdSweep of Out. */
void MigrationTD(int32_t *Code, int32_t *IdxY0, int32_t *IdSweep, int32_t *CampX, int32_t *CampY,
                 int32_t *Len, float *Mat, float *Out)
{
    int nx = *CampX, ny = *CampY, s = *IdSweep;
    (void)Code; (void)IdxY0;
    if (s < 1 || s > nx || (size_t)nx * ny > (size_t)*Len) return;
    for (int j = 1; j <= ny; j++) {
        double sum = Mat[(size_t)(s - 1) * ny + j - 1];
        int cnt = 1;
        for (int k = 1; k <= g_wnd; k++) {
            int y = mask_at(j, k);
            if (y < 1 || y > ny) continue;
            if (s - k >= 1) { sum += Mat[(size_t)(s - k - 1) * ny + y - 1]; cnt++; }
            if (s + k <= nx) { sum += Mat[(size_t)(s + k - 1) * ny + y - 1]; cnt++; }
        }
        Out[(size_t)(s - 1) * ny + j - 1] = (float)(sum / cnt);
    }
}

/* ---------- filters ---------- */

static double sinc_lp(int m, double fc)   /* ideal low-pass impulse response, fc in cycles/sample */
{
    if (m == 0) return 2.0 * fc;
    return sin(2.0 * M_PI * fc * m) / (M_PI * m);
}

/* Blackman-windowed sinc band-pass (bandstop = 0) or band-stop (bandstop = 1), zero phase,
 * applied in place with zero padding. f1/f2 are cycles per sample. */
static void fir_band(double f1, double f2, int n, float *v, int bandstop)
{
    if (n < 2 || !(f2 > f1)) return;
    if (f1 < 0) f1 = 0;
    int haslow = f1 > 0, hashigh = f2 < 0.5;
    if (!haslow && !hashigh) { if (bandstop) memset(v, 0, sizeof(float) * n); return; }
    double tw = 0.5;
    if (haslow) tw = fmin(tw, 0.5 * f1);
    if (hashigh) tw = fmin(tw, 0.5 * (0.5 - f2));
    tw = fmin(tw, 0.5 * (f2 - f1));
    int m = (int)ceil(5.5 / tw / 2.0);
    m = imin(imax(m, 4), imin(n, 512));
    int len = 2 * m + 1;
    double *h = malloc(sizeof(double) * len);
    for (int i = -m; i <= m; i++) {
        double w = 0.42 + 0.5 * cos(M_PI * i / m) + 0.08 * cos(2.0 * M_PI * i / m);
        double bp = (hashigh ? sinc_lp(i, f2) : (i == 0 ? 1.0 : 0.0)) - (haslow ? sinc_lp(i, f1) : 0.0);
        h[i + m] = bp * w;
    }
    if (bandstop) { for (int i = 0; i < len; i++) h[i] = -h[i]; h[m] += 1.0; }
    float *x = malloc(sizeof(float) * n);
    memcpy(x, v, sizeof(float) * n);
    for (int i = 0; i < n; i++) {
        double acc = 0.0;
        int lo = imax(-m, i - (n - 1)), hi = imin(m, i);
        for (int k = lo; k <= hi; k++) acc += h[k + m] * x[i - k];
        v[i] = (float)acc;
    }
    free(x); free(h);
}

void FilterFir(float *Cell, float *FreqMin, float *FreqMax, int32_t *n, float *V)
{
    fir_band((double)*FreqMin * *Cell, (double)*FreqMax * *Cell, *n, V, 0);
}

void FilterFirA(float *Cell, float *FreqMin, float *FreqMax, int32_t *n, float *V)
{
    fir_band((double)*FreqMin * *Cell, (double)*FreqMax * *Cell, *n, V, 0);
}

void FilterNotch(float *FreqMin, float *FreqMax, float *Cell, int32_t *n, float *V)
{
    fir_band((double)*FreqMin * *Cell, (double)*FreqMax * *Cell, *n, V, 1);
}

/* In-place radix-2 FFT, len a power of two; inverse without the 1/len scale. */
static void fft(double *re, double *im, int len, int inverse)
{
    for (int i = 1, j = 0; i < len; i++) {
        int bit = len >> 1;
        for (; j & bit; bit >>= 1) j ^= bit;
        j |= bit;
        if (i < j) { double t = re[i]; re[i] = re[j]; re[j] = t; t = im[i]; im[i] = im[j]; im[j] = t; }
    }
    for (int size = 2; size <= len; size <<= 1) {
        double ang = (inverse ? 2.0 : -2.0) * M_PI / size;
        for (int s = 0; s < len; s += size)
            for (int k = 0; k < size / 2; k++) {
                double wr = cos(ang * k), wi = sin(ang * k);
                int a = s + k, b = a + size / 2;
                double tr = re[b] * wr - im[b] * wi, ti = re[b] * wi + im[b] * wr;
                re[b] = re[a] - tr; im[b] = im[a] - ti;
                re[a] += tr; im[a] += ti;
            }
    }
}

/* Envelope |x + i H(x)| of the analytic signal. */
void FilterHilbert(int32_t *n, float *V)
{
    int nn = *n, len = 1;
    if (nn < 2) return;
    while (len < nn) len <<= 1;
    double *re = calloc(len, sizeof(double)), *im = calloc(len, sizeof(double));
    for (int i = 0; i < nn; i++) re[i] = V[i];
    fft(re, im, len, 0);
    for (int k = 1; k < len / 2; k++) { re[k] *= 2; im[k] *= 2; }
    for (int k = len / 2 + 1; k < len; k++) { re[k] = 0; im[k] = 0; }
    fft(re, im, len, 1);
    for (int i = 0; i < nn; i++) V[i] = (float)(hypot(re[i], im[i]) / len);
    free(re); free(im);
}

/* Running maximum of |v| over +-Half samples. */
void FilterMax(int32_t *Half, int32_t *n, float *V)
{
    int nn = *n, hw = imax(*Half, 0);
    float *x = malloc(sizeof(float) * (nn > 0 ? nn : 1));
    for (int i = 0; i < nn; i++) x[i] = fabsf(V[i]);
    for (int i = 0; i < nn; i++) {
        float m = 0.0f;
        for (int k = imax(0, i - hw); k <= imin(nn - 1, i + hw); k++) if (x[k] > m) m = x[k];
        V[i] = m;
    }
    free(x);
}

void FilterUDinit(char *cmd, int32_t len)
{
    (void)len;
    char *p = cmd, *end;
    size_t l = strlen(cmd);
    for (int k = 0; k < 17; k++) {
        long t = 0;
        if (p && (size_t)(p - cmd) < l) { t = strtol(p, &end, 10); p = (end == p) ? NULL : end; }
        g_taps[k] = (int32_t)t;
    }
}

/* y[i] = sum_k taps[k] * x[i+k-8], zero outside, not normalised. */
void FilterUD(int32_t *n, float *V)
{
    int nn = *n;
    float *x = malloc(sizeof(float) * (nn > 0 ? nn : 1));
    memcpy(x, V, sizeof(float) * (nn > 0 ? nn : 0));
    for (int i = 0; i < nn; i++) {
        double acc = 0.0;
        for (int k = 0; k < 17; k++) {
            int s = i + k - 8;
            if (s >= 0 && s < nn) acc += (double)g_taps[k] * x[s];
        }
        V[i] = (float)acc;
    }
    free(x);
}

void Dewow(int32_t *n, float *V)
{
    int nn = *n;
    double m = 0.0;
    if (nn < 1) return;
    for (int i = 0; i < nn; i++) m += V[i];
    m /= nn;
    for (int i = 0; i < nn; i++) V[i] = (float)(V[i] - m);
}

/* ---------- time zero, shifts, resampling ---------- */

/* First soil sample: the first sample after the direct-wave peak (largest |v|) whose sign
 * differs from the peak's. 1-based. */
static int zero_cross(int n, const float *v)
{
    int p = 0;
    for (int i = 1; i < n; i++) if (fabsf(v[i]) > fabsf(v[p])) p = i;
    if (n < 1 || v[p] == 0.0f) return 1;
    int i = p;
    while (i < n && v[i] * v[p] > 0.0f) i++;
    return i < n ? i + 1 : p + 1;
}

void ZeroCross(int32_t *IdxOut, int32_t *n, float *V)
{
    *IdxOut = zero_cross(*n, V);
}

int32_t IdStartTime(int32_t *CampX, int32_t *CampY, float *Mat)
{
    int nx = *CampX, ny = *CampY;
    if (nx < 1 || ny < 1) return 1;
    float *m = calloc(ny, sizeof(float));
    for (int s = 0; s < nx; s++)
        for (int j = 0; j < ny; j++) m[j] += Mat[(size_t)s * ny + j] / nx;
    int r = zero_cross(ny, m);
    free(m);
    return r;
}

static void shift_up(int n, int idx, float *v)
{
    int d = imax(idx, 1) - 1;
    for (int i = 0; i < n; i++) v[i] = (i + d < n) ? v[i + d] : 0.0f;
}

void ShiftSoilcalibration(int32_t *n, int32_t *Idx, float *V) { shift_up(*n, *Idx, V); }

void ShiftDataUp(int32_t *CampX, int32_t *CampY, int32_t *Idx, float *Mat)
{
    for (int s = 0; s < *CampX; s++) shift_up(*CampY, *Idx, Mat + (size_t)s * *CampY);
}

void ShiftDataUp1(int32_t *CampX, int32_t *CampY, int32_t *Idx, float *Mat)
{
    for (int s = 0; s < *CampX; s++) shift_up(*CampY, Idx[s], Mat + (size_t)s * *CampY);
}

/* Linear interpolation of In (nIn samples) at nOut evenly spaced points: output j sits at input
 * position j*nIn/nOut (0-based), so a factor-3 over- then sub-sampling returns the input. */
static void resample(int nin, int nout, const float *in, float *out)
{
    if (nin < 1 || nout < 1) return;
    double r = (double)nin / nout;
    for (int j = 0; j < nout; j++) {
        double p = j * r;
        int i = (int)floor(p);
        double f = p - i;
        if (i >= nin - 1) out[j] = in[nin - 1];
        else out[j] = (float)(in[i] * (1.0 - f) + in[i + 1] * f);
    }
}

void OverSampling(int32_t *nIn, int32_t *nOut, float *In, float *Out) { resample(*nIn, *nOut, In, Out); }
void SubSampling(int32_t *nIn, int32_t *nOut, float *In, float *Out) { resample(*nIn, *nOut, In, Out); }

/* ---------- arrays, background ---------- */

/* Subtract the mean over a window of Wnd traces centred on each trace (clipped at the ends). */
void ClearArray(int32_t *n, int32_t *Wnd, float *V)
{
    int nn = *n, w = imax(*Wnd, 1);
    if (nn < 1) return;
    double *cs = malloc(sizeof(double) * (nn + 1));
    cs[0] = 0.0;
    for (int i = 0; i < nn; i++) cs[i + 1] = cs[i] + V[i];
    for (int i = 0; i < nn; i++) {
        int a = imax(0, i - w / 2), b = imin(nn, a + w);
        a = imax(0, b - w);
        V[i] = (float)(V[i] - (cs[b] - cs[a]) / (b - a));
    }
    free(cs);
}

void BCKGRemoval(int32_t *n, float *V, float *Mean)
{
    for (int i = 0; i < *n; i++) V[i] -= Mean[i];
}

void CopyArray(int32_t *n, float *c, float *A, float *B)
{
    float k = *c;
    for (int i = 0; i < *n; i++) B[i] = k * A[i];
}

void MeanArray(int32_t *k, int32_t *n, float *V, float *M)
{
    double kk = *k < 1 ? 1.0 : *k;
    for (int i = 0; i < *n; i++) M[i] = (float)(M[i] * (kk - 1.0) / kk + V[i] / kk);
}

void MeanPowerArray(int32_t *k, int32_t *n, float *V, float *M)
{
    double kk = *k < 1 ? 1.0 : *k;
    for (int i = 0; i < *n; i++) M[i] = (float)(M[i] * (kk - 1.0) / kk + (double)V[i] * V[i] / kk);
}

/* ---------- STC (gain against depth) ---------- */

/* Straight-line least-squares fit of log10(mean power) against depth from Idx0 on, floored at the
 * mean log power of the deepest samples (the noise floor); STC = 10^(-fit/2). 1 above Idx0. */
void StcLinCoeff(int32_t *n, int32_t *Idx0, float *YCell, float *MP, float *STC)
{
    int nn = *n, i0 = imin(imax(*Idx0, 1), nn);
    double dz = *YCell > 0 ? *YCell : 1.0;
    double sx = 0, sy = 0, sxx = 0, sxy = 0; int cnt = 0;
    for (int i = i0; i <= nn; i++) {
        if (!(MP[i - 1] > 0)) continue;
        double x = (i - i0) * dz, y = log10(MP[i - 1]);
        sx += x; sy += y; sxx += x * x; sxy += x * y; cnt++;
    }
    if (nn < 1) return;
    if (cnt < 2) { for (int i = 0; i < nn; i++) STC[i] = 1.0f; return; }
    double den = cnt * sxx - sx * sx;
    double b = den != 0 ? (cnt * sxy - sx * sy) / den : 0.0, a = (sy - b * sx) / cnt;
    int tail = imax(1, imin(32, (nn - i0 + 1) / 8)), tc = 0;
    double floor_ = 0.0;
    for (int i = nn - tail + 1; i <= nn; i++) if (MP[i - 1] > 0) { floor_ += log10(MP[i - 1]); tc++; }
    floor_ = tc ? floor_ / tc : -INFINITY;
    for (int i = 1; i <= nn; i++) {
        if (i < i0) { STC[i - 1] = 1.0f; continue; }
        double fit = fmax(a + b * (i - i0) * dz, floor_);
        STC[i - 1] = (float)pow(10.0, -fit / 2.0);
    }
}

/* 1/sqrt of the mean power smoothed by a running mean over +-half samples (from Idx0 on),
 * floored at 1e-6 of its maximum. */
static void stc_smooth(int nn, int i0, int half, const float *MP, float *STC)
{
    if (nn < 1) return;
    i0 = imin(imax(i0, 1), nn);
    int len = nn - i0 + 1;
    double *cs = malloc(sizeof(double) * (len + 1)), *sm = malloc(sizeof(double) * len);
    cs[0] = 0.0;
    for (int i = 0; i < len; i++) cs[i + 1] = cs[i] + fmax(MP[i0 - 1 + i], 0.0);
    double mx = 0.0;
    for (int i = 0; i < len; i++) {
        int a = imax(0, i - half), b = imin(len, i + half + 1);
        sm[i] = (cs[b] - cs[a]) / (b - a);
        if (sm[i] > mx) mx = sm[i];
    }
    double fl = fmax(mx * 1e-6, 1e-30);
    for (int i = 1; i < i0; i++) STC[i - 1] = 1.0f;
    for (int i = 0; i < len; i++) STC[i0 - 1 + i] = (float)(1.0 / sqrt(fmax(sm[i], fl)));
    free(cs); free(sm);
}

void StcSmoothCoeff(int32_t *n, int32_t *Idx0, float *MP, float *STC)
{
    stc_smooth(*n, *Idx0, imax(2, *n / 32), MP, STC);
}

void StcSmooth2(int32_t *n, float *MP, float *STC)
{
    stc_smooth(*n, 1, imax(4, *n / 16), MP, STC);
}

/* Per window of XStep (in sweeps of XCell): mean power of the window's sweeps -> StcSmoothCoeff
 * -> applied to those sweeps. A short last window joins the one before. */
void StcSmoothMat(float *XStep, float *X0, float *XMax, float *XCell, int32_t *CampX, int32_t *CampY,
                  int32_t *Idx0, float *Mat)
{
    int nx = *CampX, ny = *CampY;
    (void)X0; (void)XMax;
    if (nx < 1 || ny < 1) return;
    int w = (*XCell > 0) ? (int)lround(*XStep / *XCell) : nx;
    w = imin(imax(w, 1), nx);
    float *mp = malloc(sizeof(float) * ny), *stc = malloc(sizeof(float) * ny);
    for (int s0 = 0; s0 < nx; ) {
        int s1 = imin(nx, s0 + w);
        if (nx - s1 > 0 && nx - s1 < (w + 1) / 2) s1 = nx;
        memset(mp, 0, sizeof(float) * ny);
        for (int s = s0; s < s1; s++) {
            int32_t k = s - s0 + 1;
            MeanPowerArray(&k, CampY, Mat + (size_t)s * ny, mp);
        }
        StcSmoothCoeff(CampY, Idx0, mp, stc);
        for (int s = s0; s < s1; s++)
            for (int j = 0; j < ny; j++) Mat[(size_t)s * ny + j] *= stc[j];
        s0 = s1;
    }
    free(mp); free(stc);
}

void computeStcEvi(int32_t *n, float *V, float *STC, float *Norm)
{
    for (int i = 0; i < *n; i++) V[i] *= STC[i] * *Norm;
}

void ApplySTC(int32_t *n, float *V, float *STC)
{
    for (int i = 0; i < *n; i++) V[i] *= STC[i];
}

/* ---------- detection ---------- */

void MaxForLayers(int32_t *L, int32_t *Per, float *V, float *Max)
{
    for (int l = 0; l < *L; l++) {
        float m = 0.0f;
        for (int i = 0; i < *Per; i++) {
            float a = fabsf(V[(size_t)l * *Per + i]);
            if (a > m) m = a;
        }
        Max[l] = m;
    }
}

void ApplyThreshold(int32_t *n, float *Thr, float *V)
{
    for (int i = 0; i < *n; i++) V[i] = V[i] > Thr[i] ? 1.0f : 0.0f;
}
