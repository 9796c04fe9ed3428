/* Stand-in for the maker's Windows DLL GeoConv2 (WGS84 coordinate conversions), written from its
 * callers (005 DecodeGpsString, 004 GpsManager and Geographic_Info): only
 * GeoConv_GGA_To_Geodetic_Deg, GeoConv_Geodetic_Deg_To_UTM and GeoConv_UTM_To_Geodetic_Deg, with
 * the ByVal inputs those callers declare. Each returns 0 on success. UTM: transverse Mercator on
 * the WGS84 ellipsoid, scale 0.9996, false easting 500000 m, false northing 0 (north) or
 * 10000000 m (south); hemisphere 1 is north, anything else south. */
#include <stdint.h>
#include <math.h>

static const double A = 6378137.0;             /* WGS84 semi-major axis */
static const double F = 1.0 / 298.257223563;   /* WGS84 flattening */
static const double K0 = 0.9996;
static const double DEG = M_PI / 180.0;

/* Degrees and minutes of a GGA sentence; the degrees carry the sign. */
int32_t GeoConv_GGA_To_Geodetic_Deg(int32_t latDeg, double latMin, int32_t lonDeg, double lonMin,
                                    double *lat, double *lon)
{
    *lat = latDeg < 0 ? latDeg - latMin / 60.0 : latDeg + latMin / 60.0;
    *lon = lonDeg < 0 ? lonDeg - lonMin / 60.0 : lonDeg + lonMin / 60.0;
    return (fabs(*lat) <= 90.0 && fabs(*lon) <= 180.0) ? 0 : 1;
}

/* Meridian arc length from the equator to latitude phi (radians). */
static double meridian_arc(double phi)
{
    double e2 = F * (2 - F), e4 = e2 * e2, e6 = e4 * e2;
    return A * ((1 - e2 / 4 - 3 * e4 / 64 - 5 * e6 / 256) * phi
                - (3 * e2 / 8 + 3 * e4 / 32 + 45 * e6 / 1024) * sin(2 * phi)
                + (15 * e4 / 256 + 45 * e6 / 1024) * sin(4 * phi)
                - (35 * e6 / 3072) * sin(6 * phi));
}

int32_t GeoConv_Geodetic_Deg_To_UTM(double lat, double lon, int32_t *zone, int32_t *hemi,
                                    double *E, double *N)
{
    double e2 = F * (2 - F), ep2 = e2 / (1 - e2);
    double phi, lam0, n, t, c, a, m;
    int z;

    if (fabs(lat) > 90.0 || fabs(lon) > 180.0)
        return 1;
    z = (int)floor((lon + 180.0) / 6.0) + 1;
    if (z > 60)
        z = 60;
    phi = lat * DEG;
    lam0 = ((z - 1) * 6 - 180 + 3) * DEG;
    n = A / sqrt(1 - e2 * sin(phi) * sin(phi));
    t = tan(phi) * tan(phi);
    c = ep2 * cos(phi) * cos(phi);
    a = cos(phi) * (lon * DEG - lam0);
    m = meridian_arc(phi);

    *E = 500000.0 + K0 * n * (a + (1 - t + c) * pow(a, 3) / 6
                              + (5 - 18 * t + t * t + 72 * c - 58 * ep2) * pow(a, 5) / 120);
    *N = K0 * (m + n * tan(phi) * (a * a / 2 + (5 - t + 9 * c + 4 * c * c) * pow(a, 4) / 24
                                   + (61 - 58 * t + t * t + 600 * c - 330 * ep2) * pow(a, 6) / 720));
    *zone = z;
    *hemi = lat >= 0 ? 1 : -1;
    if (lat < 0)
        *N += 10000000.0;
    return 0;
}

int32_t GeoConv_UTM_To_Geodetic_Deg(int32_t zone, int32_t hemi, double E, double N,
                                    double *lat, double *lon)
{
    double e2 = F * (2 - F), ep2 = e2 / (1 - e2);
    double e1 = (1 - sqrt(1 - e2)) / (1 + sqrt(1 - e2));
    double m, mu, phi1, n1, t1, c1, r1, d, x, y;

    if (zone < 1 || zone > 60)
        return 1;
    x = E - 500000.0;
    y = hemi == 1 ? N : N - 10000000.0;
    m = y / K0;
    mu = m / (A * (1 - e2 / 4 - 3 * e2 * e2 / 64 - 5 * e2 * e2 * e2 / 256));
    phi1 = mu + (3 * e1 / 2 - 27 * pow(e1, 3) / 32) * sin(2 * mu)
           + (21 * e1 * e1 / 16 - 55 * pow(e1, 4) / 32) * sin(4 * mu)
           + (151 * pow(e1, 3) / 96) * sin(6 * mu)
           + (1097 * pow(e1, 4) / 512) * sin(8 * mu);
    n1 = A / sqrt(1 - e2 * sin(phi1) * sin(phi1));
    t1 = tan(phi1) * tan(phi1);
    c1 = ep2 * cos(phi1) * cos(phi1);
    r1 = A * (1 - e2) / pow(1 - e2 * sin(phi1) * sin(phi1), 1.5);
    d = x / (n1 * K0);

    *lat = (phi1 - (n1 * tan(phi1) / r1)
                   * (d * d / 2 - (5 + 3 * t1 + 10 * c1 - 4 * c1 * c1 - 9 * ep2) * pow(d, 4) / 24
                      + (61 + 90 * t1 + 298 * c1 + 45 * t1 * t1 - 252 * ep2 - 3 * c1 * c1) * pow(d, 6) / 720))
           / DEG;
    *lon = ((zone - 1) * 6 - 180 + 3)
           + ((d - (1 + 2 * t1 + c1) * pow(d, 3) / 6
               + (5 - 2 * c1 + 28 * t1 - 3 * c1 * c1 + 8 * ep2 + 24 * t1 * t1) * pow(d, 5) / 120)
              / cos(phi1)) / DEG;
    return 0;
}
