/*
 * Stand-in for the native SGP4Wrapper.dll, a Windows DLL that is not to be had here. Built as
 * libSGP4Wrapper.so, which Mono loads for DllImport("SGP4Wrapper.dll").
 *
 * Near-Earth SGP4 (orbits under 225 minutes) as set out in Spacetrack Report No. 3, with the
 * WGS-72 constants that TLEs are made for. Times are minutes since 1970-01-01 00:00 UTC;
 * positions are km in the TLE's inertial frame (TEME).
 */
#include <math.h>
#include <stdlib.h>
#include <string.h>

#define XKMPER 6378.135                 /* earth radius, km */
#define XKE 0.0743669161331734          /* sqrt(GM) in earth radii^1.5 per minute */
#define CK2 (0.5 * 0.001082616)         /* J2 / 2 */
#define CK4 (-0.375 * -0.00000165597)   /* -3 J4 / 8 */
#define XJ3 (-0.00000253881)
#define TWOPI (2.0 * M_PI)

static double epoch, bstar, xincl, xnodeo, eo, omegao, xmo, xnodp, aodp;
static double c1, c4, c5, d2, d3, d4, t2cof, t3cof, t4cof, t5cof, eta, delmo, sinmo;
static double xmdot, omgdot, xnodot, xnodcf, omgcof, xmcof, xlcof, aycof;
static double cosio, sinio, x3thm1, x1mth2, x7thm1;
static int isimp;

/* The number in columns from..to (1-based) of a TLE line. */
static double field(const char *line, int from, int to)
{
    char text[24] = {0};
    memcpy(text, line + from - 1, to - from + 1);
    return atof(text);
}

/* Reads the elements from their fixed columns and sets up the propagator. */
void InitializeTLE(const char *line1, const char *line2)
{
    int year = (int)field(line1, 19, 20);
    year += year < 57 ? 2000 : 1900;
    double days = 0;
    for (int y = 1970; y < year; y++)
        days += (y % 4 == 0 && (y % 100 != 0 || y % 400 == 0)) ? 366 : 365;
    epoch = (days + field(line1, 21, 32) - 1.0) * 1440.0;

    /* B* is written " 12345-3": an implied leading decimal point and a power of ten. */
    bstar = field(line1, 54, 59) * 1e-5 * pow(10.0, field(line1, 60, 61));
    double deg = M_PI / 180.0;
    xincl = field(line2, 9, 16) * deg;
    xnodeo = field(line2, 18, 25) * deg;
    eo = field(line2, 27, 33) * 1e-7;
    omegao = field(line2, 35, 42) * deg;
    xmo = field(line2, 44, 51) * deg;
    double xno = field(line2, 53, 63) * TWOPI / 1440.0;

    /* Recover the original mean motion and semi-major axis from the elements. */
    cosio = cos(xincl);
    sinio = sin(xincl);
    double theta2 = cosio * cosio;
    x3thm1 = 3.0 * theta2 - 1.0;
    double betao2 = 1.0 - eo * eo, betao = sqrt(betao2);
    double a1 = pow(XKE / xno, 2.0 / 3.0);
    double del1 = 1.5 * CK2 * x3thm1 / (a1 * a1 * betao * betao2);
    double ao = a1 * (1.0 - del1 * (1.0 / 3.0 + del1 * (1.0 + 134.0 / 81.0 * del1)));
    double delo = 1.5 * CK2 * x3thm1 / (ao * ao * betao * betao2);
    xnodp = xno / (1.0 + delo);
    aodp = ao / (1.0 - delo);

    /* Perigee under 220 km: the simpler drag terms only. */
    isimp = aodp * (1.0 - eo) < 220.0 / XKMPER + 1.0;

    /* The atmosphere's parameters s and q0, adjusted for a perigee under 156 km. */
    double s4 = 1.0 + 78.0 / XKMPER, qoms24 = pow(42.0 / XKMPER, 4);
    double perige = (aodp * (1.0 - eo) - 1.0) * XKMPER;
    if (perige < 156.0) {
        s4 = perige <= 98.0 ? 20.0 : perige - 78.0;
        qoms24 = pow((120.0 - s4) / XKMPER, 4);
        s4 = s4 / XKMPER + 1.0;
    }

    double pinvsq = 1.0 / (aodp * aodp * betao2 * betao2);
    double tsi = 1.0 / (aodp - s4);
    eta = aodp * eo * tsi;
    double etasq = eta * eta, eeta = eo * eta;
    double psisq = fabs(1.0 - etasq);
    double coef = qoms24 * pow(tsi, 4), coef1 = coef / pow(psisq, 3.5);
    double c2 = coef1 * xnodp * (aodp * (1.0 + 1.5 * etasq + eeta * (4.0 + etasq))
        + 0.75 * CK2 * tsi / psisq * x3thm1 * (8.0 + 3.0 * etasq * (8.0 + etasq)));
    c1 = bstar * c2;
    double a3ovk2 = -XJ3 / CK2;
    double c3 = coef * tsi * a3ovk2 * xnodp * sinio / eo;
    x1mth2 = 1.0 - theta2;
    c4 = 2.0 * xnodp * coef1 * aodp * betao2 * (eta * (2.0 + 0.5 * etasq) + eo * (0.5 + 2.0 * etasq)
        - 2.0 * CK2 * tsi / (aodp * psisq) * (-3.0 * x3thm1 * (1.0 - 2.0 * eeta + etasq * (1.5 - 0.5 * eeta))
        + 0.75 * x1mth2 * (2.0 * etasq - eeta * (1.0 + etasq)) * cos(2.0 * omegao)));
    c5 = 2.0 * coef1 * aodp * betao2 * (1.0 + 2.75 * (etasq + eeta) + eeta * etasq);

    /* Secular rates of mean anomaly, argument of perigee and node. */
    double theta4 = theta2 * theta2;
    double temp1 = 3.0 * CK2 * pinvsq * xnodp, temp2 = temp1 * CK2 * pinvsq;
    double temp3 = 1.25 * CK4 * pinvsq * pinvsq * xnodp;
    xmdot = xnodp + 0.5 * temp1 * betao * x3thm1 + 0.0625 * temp2 * betao * (13.0 - 78.0 * theta2 + 137.0 * theta4);
    omgdot = -0.5 * temp1 * (1.0 - 5.0 * theta2) + 0.0625 * temp2 * (7.0 - 114.0 * theta2 + 395.0 * theta4)
        + temp3 * (3.0 - 36.0 * theta2 + 49.0 * theta4);
    double xhdot1 = -temp1 * cosio;
    xnodot = xhdot1 + (0.5 * temp2 * (4.0 - 19.0 * theta2) + 2.0 * temp3 * (3.0 - 7.0 * theta2)) * cosio;
    omgcof = bstar * c3 * cos(omegao);
    xmcof = -2.0 / 3.0 * coef * bstar / eeta;
    xnodcf = 3.5 * betao2 * xhdot1 * c1;
    t2cof = 1.5 * c1;
    xlcof = 0.125 * a3ovk2 * sinio * (3.0 + 5.0 * cosio) / (1.0 + cosio);
    aycof = 0.25 * a3ovk2 * sinio;
    delmo = pow(1.0 + eta * cos(xmo), 3);
    sinmo = sin(xmo);
    x7thm1 = 7.0 * theta2 - 1.0;
    if (!isimp) {
        double c1sq = c1 * c1;
        d2 = 4.0 * aodp * tsi * c1sq;
        double temp = d2 * tsi * c1 / 3.0;
        d3 = (17.0 * aodp + s4) * temp;
        d4 = 0.5 * temp * aodp * tsi * (221.0 * aodp + 31.0 * s4) * c1;
        t3cof = d2 + 2.0 * c1sq;
        t4cof = 0.25 * (3.0 * d3 + c1 * (12.0 * d2 + 10.0 * c1sq));
        t5cof = 0.2 * (3.0 * d4 + 12.0 * c1 * d3 + 6.0 * d2 * d2 + 15.0 * c1sq * (2.0 * d2 + c1sq));
    }
}

/* The TLE's epoch, in minutes since 1970-01-01 00:00 UTC. */
double GetTleEpoch(void)
{
    return epoch;
}

/* The satellite's position in km at currentTime (minutes since 1970-01-01 00:00 UTC). */
void ComputeSatellitePosition(double currentTime, double *x, double *y, double *z)
{
    double tsince = currentTime - epoch;

    /* Secular gravity and atmospheric drag. */
    double xmdf = xmo + xmdot * tsince;
    double omgadf = omegao + omgdot * tsince;
    double xnoddf = xnodeo + xnodot * tsince;
    double omega = omgadf, xmp = xmdf, tsq = tsince * tsince;
    double xnode = xnoddf + xnodcf * tsq;
    double tempa = 1.0 - c1 * tsince, tempe = bstar * c4 * tsince, templ = t2cof * tsq;
    if (!isimp) {
        double delomg = omgcof * tsince;
        double delm = xmcof * (pow(1.0 + eta * cos(xmdf), 3) - delmo);
        xmp = xmdf + delomg + delm;
        omega = omgadf - delomg - delm;
        double tcube = tsq * tsince, tfour = tsince * tcube;
        tempa -= d2 * tsq + d3 * tcube + d4 * tfour;
        tempe += bstar * c5 * (sin(xmp) - sinmo);
        templ += t3cof * tcube + tfour * (t4cof + tsince * t5cof);
    }
    double a = aodp * tempa * tempa;
    double e = eo - tempe;
    double xl = xmp + omega + xnode + xnodp * templ;
    double beta = sqrt(1.0 - e * e);

    /* Long-period periodics. */
    double axn = e * cos(omega);
    double temp = 1.0 / (a * beta * beta);
    double xlt = xl + temp * xlcof * axn;
    double ayn = e * sin(omega) + temp * aycof;

    /* Kepler's equation, solved for E + omega. */
    double capu = fmod(xlt - xnode, TWOPI), epw = capu, sinepw = 0, cosepw = 1;
    for (int i = 0; i < 10; i++) {
        sinepw = sin(epw);
        cosepw = cos(epw);
        double next = (capu - ayn * cosepw + axn * sinepw - epw) / (1.0 - axn * cosepw - ayn * sinepw) + epw;
        double step = fabs(next - epw);
        epw = next;
        if (step <= 1e-12)
            break;
    }
    sinepw = sin(epw);
    cosepw = cos(epw);

    /* Short-period preliminary quantities. */
    double ecose = axn * cosepw + ayn * sinepw;
    double esine = axn * sinepw - ayn * cosepw;
    double elsq = axn * axn + ayn * ayn;
    double pl = a * (1.0 - elsq);
    double r = a * (1.0 - ecose);
    double betal = sqrt(1.0 - elsq);
    double cosu = a / r * (cosepw - axn + ayn * esine / (1.0 + betal));
    double sinu = a / r * (sinepw - ayn - axn * esine / (1.0 + betal));
    double u = atan2(sinu, cosu);
    double sin2u = 2.0 * sinu * cosu, cos2u = 2.0 * cosu * cosu - 1.0;
    double temp1 = CK2 / pl, temp2 = temp1 / pl;

    /* Short-period periodics. */
    double rk = r * (1.0 - 1.5 * temp2 * betal * x3thm1) + 0.5 * temp1 * x1mth2 * cos2u;
    double uk = u - 0.25 * temp2 * x7thm1 * sin2u;
    double xnodek = xnode + 1.5 * temp2 * cosio * sin2u;
    double xinck = xincl + 1.5 * temp2 * cosio * sinio * cos2u;

    /* Orientation of the orbit, then the position vector. */
    double sinuk = sin(uk), cosuk = cos(uk), sinik = sin(xinck), cosik = cos(xinck);
    double sinnok = sin(xnodek), cosnok = cos(xnodek);
    double xmx = -sinnok * cosik, xmy = cosnok * cosik;
    *x = rk * (xmx * sinuk + cosnok * cosuk) * XKMPER;
    *y = rk * (xmy * sinuk + sinnok * cosuk) * XKMPER;
    *z = rk * sinik * sinuk * XKMPER;
}
