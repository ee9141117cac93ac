/*
 * numerics.c - STAND-IN for the native vision library: the fits the tools share (line, circle, projective
 * transform) and the geometry entry points.
 */
#include "vsInternal.h"

/* Solves the n x n system a x = b in place (Gaussian elimination, partial pivoting); 0 when singular. */
static int solve(double *a, double *b, int n)
{
    for (int c = 0; c < n; c++) {
        int p = c;
        for (int r = c + 1; r < n; r++)
            if (fabs(a[r * n + c]) > fabs(a[p * n + c]))
                p = r;
        if (fabs(a[p * n + c]) < 1e-14)
            return 0;
        if (p != c) {
            for (int k = 0; k < n; k++) {
                double t = a[c * n + k];
                a[c * n + k] = a[p * n + k];
                a[p * n + k] = t;
            }
            double t = b[c];
            b[c] = b[p];
            b[p] = t;
        }
        for (int r = c + 1; r < n; r++) {
            double f = a[r * n + c] / a[c * n + c];
            for (int k = c; k < n; k++)
                a[r * n + k] -= f * a[c * n + k];
            b[r] -= f * b[c];
        }
    }
    for (int c = n - 1; c >= 0; c--) {
        for (int k = c + 1; k < n; k++)
            b[c] -= a[c * n + k] * b[k];
        b[c] /= a[c * n + c];
    }
    return 1;
}

int vsFitCircle(const double *x, const double *y, int n, double *cx, double *cy, double *r)
{
    if (n < 3)
        return -1;
    /* x^2 + y^2 + D x + E y + F = 0, least squares in (D, E, F), about the centroid for conditioning */
    double mx = 0, my = 0;
    for (int i = 0; i < n; i++) {
        mx += x[i];
        my += y[i];
    }
    mx /= n;
    my /= n;
    double a[9] = {0}, b[3] = {0};
    for (int i = 0; i < n; i++) {
        double u = x[i] - mx, v = y[i] - my, z = -(u * u + v * v), row[3] = {u, v, 1};
        for (int j = 0; j < 3; j++) {
            for (int k = 0; k < 3; k++)
                a[j * 3 + k] += row[j] * row[k];
            b[j] += row[j] * z;
        }
    }
    if (!solve(a, b, 3))
        return -1;
    double ucx = -b[0] / 2, ucy = -b[1] / 2, rr = ucx * ucx + ucy * ucy - b[2];
    if (rr <= 0)
        return -1;
    *cx = ucx + mx;
    *cy = ucy + my;
    *r = sqrt(rr);
    return 0;
}

int vsFitLinePts(const double *x, const double *y, int n, double *px, double *py, double *angleDeg)
{
    if (n < 2)
        return -1;
    double mx = 0, my = 0, sxx = 0, syy = 0, sxy = 0;
    for (int i = 0; i < n; i++) {
        mx += x[i];
        my += y[i];
    }
    mx /= n;
    my /= n;
    for (int i = 0; i < n; i++) {
        double u = x[i] - mx, v = y[i] - my;
        sxx += u * u;
        syy += v * v;
        sxy += u * v;
    }
    if (sxx + syy < 1e-12)
        return -1;
    *px = mx;
    *py = my;
    *angleDeg = 0.5 * atan2(2 * sxy, sxx - syy) * 180 / M_PI;
    return 0;
}

/* Hartley normalisation: translate to the centroid, scale to mean distance sqrt(2). */
static void normaliser(const double *p, int n, double *T)
{
    double mx = 0, my = 0, d = 0;
    for (int i = 0; i < n; i++) {
        mx += p[2 * i];
        my += p[2 * i + 1];
    }
    mx /= n;
    my /= n;
    for (int i = 0; i < n; i++)
        d += hypot(p[2 * i] - mx, p[2 * i + 1] - my);
    d /= n;
    double s = d > 1e-12 ? sqrt(2.0) / d : 1;
    double t[9] = {s, 0, -s * mx, 0, s, -s * my, 0, 0, 1};
    memcpy(T, t, sizeof t);
}

int vsFitHomography(const double *src, const double *dst, int n, double *H)
{
    if (n < 2)
        return -1;
    double Ts[9], Td[9], Tdi[9];
    normaliser(src, n, Ts);
    normaliser(dst, n, Td);
    if (!vsInvert3(Td, Tdi))
        return -1;
    int m = n >= 4 ? 8 : n == 3 ? 6 : 4;
    double a[64] = {0}, b[8] = {0}, h[9] = {0};
    for (int i = 0; i < n; i++) {
        double x, y, u, v;
        vsApplyH(Ts, src[2 * i], src[2 * i + 1], &x, &y);
        vsApplyH(Td, dst[2 * i], dst[2 * i + 1], &u, &v);
        double r1[8] = {0}, r2[8] = {0};
        if (m == 8) {           /* u = (h0 x + h1 y + h2) / (h6 x + h7 y + 1), likewise v */
            double a1[8] = {x, y, 1, 0, 0, 0, -u * x, -u * y}, a2[8] = {0, 0, 0, x, y, 1, -v * x, -v * y};
            memcpy(r1, a1, sizeof a1);
            memcpy(r2, a2, sizeof a2);
        } else if (m == 6) {    /* affine */
            double a1[6] = {x, y, 1, 0, 0, 0}, a2[6] = {0, 0, 0, x, y, 1};
            memcpy(r1, a1, sizeof a1);
            memcpy(r2, a2, sizeof a2);
        } else {                /* similarity: u = a x - b y + c, v = b x + a y + d */
            double a1[4] = {x, -y, 1, 0}, a2[4] = {y, x, 0, 1};
            memcpy(r1, a1, sizeof a1);
            memcpy(r2, a2, sizeof a2);
        }
        for (int j = 0; j < m; j++)
            for (int k = 0; k < m; k++)
                a[j * m + k] += r1[j] * r1[k] + r2[j] * r2[k];
        for (int j = 0; j < m; j++)
            b[j] += r1[j] * u + r2[j] * v;
    }
    if (!solve(a, b, m))
        return -1;
    if (m == 8) {
        memcpy(h, b, 8 * sizeof(double));
        h[8] = 1;
    } else if (m == 6) {
        memcpy(h, b, 6 * sizeof(double));
        h[8] = 1;
    } else {
        double s[9] = {b[0], -b[1], b[2], b[1], b[0], b[3], 0, 0, 1};
        memcpy(h, s, sizeof s);
    }
    /* H = Td^-1 * h * Ts */
    vsMul3(Tdi, h, H);
    vsMul3(H, Ts, H);
    double h8 = H[8];
    if (fabs(h8) > 1e-15)
        for (int i = 0; i < 9; i++)
            H[i] /= h8;
    double inv[9];
    return vsInvert3(H, inv) ? 0 : -1;
}

/* ------------------------------------------------------------------ geometry entry points */

VS_API double vsStandardDeviation(double dSum, double dSumSq, int32_t iNumSamples)
{
    if (iNumSamples < 2)
        return 0;
    double var = (dSumSq - dSum * dSum / iNumSamples) / (iNumSamples - 1);
    return var > 0 ? sqrt(var) : 0;
}

VS_API double vsPointPointDist(const double *pdA, const double *pdB) { return hypot(pdB[0] - pdA[0], pdB[1] - pdA[1]); }

/* pdLine: two points (x0, y0, x1, y1).  The foot of the perpendicular from the point. */
VS_API int32_t vsPointLine(const double *pdPoint, const double *pdLine, double *pdResult)
{
    double dx = pdLine[2] - pdLine[0], dy = pdLine[3] - pdLine[1], l2 = dx * dx + dy * dy;
    if (l2 < 1e-24)
        return -1;
    double t = ((pdPoint[0] - pdLine[0]) * dx + (pdPoint[1] - pdLine[1]) * dy) / l2;
    pdResult[0] = pdLine[0] + t * dx;
    pdResult[1] = pdLine[1] + t * dy;
    return 0;
}

/* Returns 1 and the crossing of the two infinite lines, 0 when they are parallel. */
VS_API int32_t vsLineLineIntersect(const double *pdLineA, const double *pdLineB, double *pdResult)
{
    double ax = pdLineA[2] - pdLineA[0], ay = pdLineA[3] - pdLineA[1];
    double bx = pdLineB[2] - pdLineB[0], by = pdLineB[3] - pdLineB[1];
    double den = ax * by - ay * bx;
    if (fabs(den) < 1e-12 * (hypot(ax, ay) * hypot(bx, by) + 1e-300))
        return 0;
    double t = ((pdLineB[0] - pdLineA[0]) * by - (pdLineB[1] - pdLineA[1]) * bx) / den;
    pdResult[0] = pdLineA[0] + t * ax;
    pdResult[1] = pdLineA[1] + t * ay;
    return 1;
}

/* 3-D lines given by two points each (x0, y0, z0, x1, y1, z1): the midpoint of their closest approach.
 * Returns 1, or 0 when they are parallel. */
VS_API int32_t vsThreeDLineLineIntersect(const double *pdLineA, const double *pdLineB, double *pdResult)
{
    double u[3], v[3], w[3];
    for (int i = 0; i < 3; i++) {
        u[i] = pdLineA[3 + i] - pdLineA[i];
        v[i] = pdLineB[3 + i] - pdLineB[i];
        w[i] = pdLineA[i] - pdLineB[i];
    }
    double a = u[0] * u[0] + u[1] * u[1] + u[2] * u[2], b = u[0] * v[0] + u[1] * v[1] + u[2] * v[2];
    double c = v[0] * v[0] + v[1] * v[1] + v[2] * v[2], d = u[0] * w[0] + u[1] * w[1] + u[2] * w[2];
    double e = v[0] * w[0] + v[1] * w[1] + v[2] * w[2], den = a * c - b * b;
    if (fabs(den) < 1e-12 * (a * c + 1e-300))
        return 0;
    double s = (b * e - c * d) / den, t = (a * e - b * d) / den;
    for (int i = 0; i < 3; i++)
        pdResult[i] = 0.5 * (pdLineA[i] + s * u[i] + pdLineB[i] + t * v[i]);
    return 1;
}

/* The centre of the circle through three points; -1 when they are collinear. */
VS_API int32_t vsEquiDistTo3Points(const double *pdA, const double *pdB, const double *pdC, double *pdResult)
{
    double ax = pdA[0], ay = pdA[1], bx = pdB[0], by = pdB[1], cx = pdC[0], cy = pdC[1];
    double d = 2 * (ax * (by - cy) + bx * (cy - ay) + cx * (ay - by));
    if (fabs(d) < 1e-15)
        return -1;
    double a2 = ax * ax + ay * ay, b2 = bx * bx + by * by, c2 = cx * cx + cy * cy;
    pdResult[0] = (a2 * (by - cy) + b2 * (cy - ay) + c2 * (ay - by)) / d;
    pdResult[1] = (a2 * (cx - bx) + b2 * (ax - cx) + c2 * (bx - ax)) / d;
    return 0;
}

/* The crossings of an infinite line with a circle, the one farther along the line's direction first;
 * returns their number (0, 1 or 2). */
VS_API int32_t vsLineCircleIntersect(const double *pdLine, const double *pdCenter, double dRadius, double *pdResult)
{
    double dx = pdLine[2] - pdLine[0], dy = pdLine[3] - pdLine[1], fx = pdLine[0] - pdCenter[0], fy = pdLine[1] - pdCenter[1];
    double a = dx * dx + dy * dy, b = 2 * (fx * dx + fy * dy), c = fx * fx + fy * fy - dRadius * dRadius;
    if (a < 1e-24)
        return 0;
    double disc = b * b - 4 * a * c;
    if (disc < 0)
        return 0;
    double sq = sqrt(disc), t1 = (-b + sq) / (2 * a), t2 = (-b - sq) / (2 * a);
    pdResult[0] = pdLine[0] + t1 * dx;
    pdResult[1] = pdLine[1] + t1 * dy;
    pdResult[2] = pdLine[0] + t2 * dx;
    pdResult[3] = pdLine[1] + t2 * dy;
    return disc == 0 ? 1 : 2;
}

/* The crossings of two circles; returns their number (0, 1 or 2). */
VS_API int32_t vsCircleCircleIntersect(const double *pdCenterA, double dRadiusA, const double *pdCenterB, double dRadiusB,
                                       double *pdResult)
{
    double dx = pdCenterB[0] - pdCenterA[0], dy = pdCenterB[1] - pdCenterA[1], d = hypot(dx, dy);
    if (d < 1e-12 || d > dRadiusA + dRadiusB || d < fabs(dRadiusA - dRadiusB))
        return 0;
    double a = (dRadiusA * dRadiusA - dRadiusB * dRadiusB + d * d) / (2 * d);
    double h2 = dRadiusA * dRadiusA - a * a, h = h2 > 0 ? sqrt(h2) : 0;
    double px = pdCenterA[0] + a * dx / d, py = pdCenterA[1] + a * dy / d;
    pdResult[0] = px + h * dy / d;
    pdResult[1] = py - h * dx / d;
    pdResult[2] = px - h * dy / d;
    pdResult[3] = py + h * dx / d;
    return h > 0 ? 2 : 1;
}
