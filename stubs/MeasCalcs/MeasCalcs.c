/*
 * Stand-in for MeasCalcs.dll, the Windows library declared in src/modMeasure.vb, which can't be
 * had. Built as libMeasCalcs.so beside Measure.exe (Mono loads it for "MeasCalcs.dll"); it holds
 * the seven routines the program calls. The general mathematics (real FFT, Legendre polynomials,
 * spherical Bessel functions, linear solve) is GSL's.
 * Layouts are the VB ones: arrays row-major, a ByRef element is a pointer into its array, and
 * Complex is two doubles, real then imaginary.
 * Field model: p(r, theta) = sum over n < N of A_n h_n(kr) P_n(cos theta), h_n = j_n + i y_n.
 */
#include <complex.h>
#include <math.h>
#include <stdlib.h>
#include <string.h>
#include <gsl/gsl_errno.h>
#include <gsl/gsl_fft_real.h>
#include <gsl/gsl_linalg.h>
#include <gsl/gsl_sf_bessel.h>
#include <gsl/gsl_sf_legendre.h>

typedef struct { double re, im; } Complex;

#define SOUND_SPEED 343.0
#define AIR_DENSITY 1.21
#define MAX_COEF 64

static Complex pack(double complex z) { Complex c = { creal(z), cimag(z) }; return c; }
static double complex unpack(Complex c) { return c.re + I * c.im; }
static double wavenumber(double f) { return 2 * M_PI * f / SOUND_SPEED; }

__attribute__((constructor)) static void quiet_gsl(void) { gsl_set_error_handler_off(); }

/* h_n(x) for n = 0 .. N, and where d is given, h_n'(x) for n < N. */
static void hankel(int N, double x, double complex *h, double complex *d)
{
    double j[MAX_COEF + 2], y[MAX_COEF + 2];
    if (N < 1) N = 1;
    gsl_sf_bessel_jl_array(N, x, j);
    gsl_sf_bessel_yl_array(N, x, y);
    for (int n = 0; n <= N; n++) h[n] = j[n] + I * y[n];
    if (d) for (int n = 0; n < N; n++) d[n] = n == 0 ? -h[1] : h[n - 1] - (n + 1) / x * h[n];
}

/* Forward real FFT of *n samples in place: data[0] DC, data[1] Nyquist, then re, im of bin k. */
void FFT(double *data, int *n)
{
    int m = *n;
    double *t = malloc(m * sizeof *t);
    memcpy(t, data, m * sizeof *t);
    gsl_fft_real_radix2_transform(t, 1, m); /* r0 r1 .. r(m/2) i(m/2-1) .. i1 */
    data[0] = t[0];
    data[1] = t[m / 2];
    for (int k = 1; k < m / 2; k++) {
        data[2 * k] = t[k];
        data[2 * k + 1] = t[m - k];
    }
    free(t);
}

/* nlin + 1 bins df Hz apart, interpolated at nlog frequencies from 20 Hz to 20 kHz. */
void LinToLog(const Complex *in, double df, int nlin, Complex *out, int nlog, double *freqs)
{
    for (int i = 0; i < nlog; i++) {
        freqs[i] = 20 * pow(10, 3.0 * i / (nlog - 1));
        double x = freqs[i] / df;
        int j = (int)x;
        if (j >= nlin) {
            out[i] = in[nlin];
            continue;
        }
        out[i] = pack(unpack(in[j]) + (x - j) * (unpack(in[j + 1]) - unpack(in[j])));
    }
}

/* Each point becomes the mean of the points in its band: 1/3, 1/6, 1/12 octave, Zwicker's critical
 * band, Moore's ERB; type 5 (Narrow) leaves the data as it is. */
void Smooth(double *data, const double *freqs, int n, int type)
{
    static const double fraction[] = { 3, 6, 12 };
    if (type < 0 || type > 4) return;
    double *orig = malloc(n * sizeof *orig);
    memcpy(orig, data, n * sizeof *orig);
    for (int i = 0; i < n; i++) {
        double f = freqs[i], khz = f / 1000, lo, hi;
        if (type < 3) {
            double r = pow(2, 0.5 / fraction[type]);
            lo = f / r;
            hi = f * r;
        } else {
            double w = type == 3 ? 25 + 75 * pow(1 + 1.4 * khz * khz, 0.69) : 24.7 * (4.37 * khz + 1);
            lo = f - w / 2;
            hi = f + w / 2;
        }
        double sum = 0;
        int count = 0;
        for (int j = 0; j < n; j++)
            if (freqs[j] >= lo && freqs[j] <= hi) {
                sum += orig[j];
                count++;
            }
        data[i] = sum / count;
    }
    free(orig);
}

/* Sum over n of A_n h_n(kr) P_n(cos theta), or with h_n' where derivative is set. */
static double complex series(const Complex *A, int N, double theta, double f, double r, int derivative)
{
    double complex h[MAX_COEF + 2], dh[MAX_COEF + 2], sum = 0;
    double P[MAX_COEF + 2];
    hankel(N, wavenumber(f) * r, h, dh);
    gsl_sf_legendre_Pl_array(N, cos(theta), P);
    for (int n = 0; n < N; n++) sum += unpack(A[n]) * (derivative ? dh[n] : h[n]) * P[n];
    return sum;
}

/* Pressure of the coefficients A at (r, theta). */
static double complex pressure(const Complex *A, int N, double theta, double f, double r)
{
    return series(A, N, theta, f, r, 0);
}

/* Coefficients of a source with velocity coefficients V on a sphere of radius a, behind the
 * high-pass resonance f0, Q. */
static void piston(const double *V, int N, double f, double a, double f0, double Q, double gain, Complex *A)
{
    double complex h[MAX_COEF + 2], dh[MAX_COEF + 2];
    double x = f / f0;
    double complex H = -x * x / (1 - x * x + I * x / Q);
    hankel(N, wavenumber(f) * a, h, dh);
    for (int n = 0; n < N; n++) A[n] = pack(gain * H * V[n] / dh[n]);
}

/* Fits modal coefficients modal(f, n) to data(f, angle) measured at radius R. Below k a = katrans
 * they are those of a piston of radius b on a sphere of radius a behind a resonance f0, Q,
 * scaled to LFgain times the fit on axis at the first fitted frequency. */
void CalSpatial(const Complex *data, const double *angles, int nang, const double *freqs, int nfreq,
                Complex *modal, int N, double R, double katrans, double LFgain, double a, double b,
                double f0, double Q, int dipole)
{
    double *P = malloc(nang * (N + 1) * sizeof *P);
    for (int i = 0; i < nang; i++) gsl_sf_legendre_Pl_array(N, cos(angles[i]), P + i * (N + 1));
    /* Normal equations with a small ridge term, the same for every frequency. */
    gsl_matrix *M = gsl_matrix_alloc(N, N);
    double trace = 0;
    for (int n = 0; n < N; n++)
        for (int m = 0; m < N; m++) {
            double s = 0;
            for (int i = 0; i < nang; i++) s += P[i * (N + 1) + n] * P[i * (N + 1) + m];
            gsl_matrix_set(M, n, m, s);
            if (n == m) trace += s;
        }
    for (int n = 0; n < N; n++) gsl_matrix_set(M, n, n, gsl_matrix_get(M, n, n) + 1e-3 * trace / N);
    gsl_permutation *perm = gsl_permutation_alloc(N);
    int sign;
    gsl_linalg_LU_decomp(M, perm, &sign);
    gsl_vector *re = gsl_vector_alloc(N), *im = gsl_vector_alloc(N);
    double complex h[MAX_COEF + 2];
    int first = -1;
    for (int f = 0; f < nfreq; f++) {
        for (int n = 0; n < N; n++) {
            double complex s = 0;
            for (int i = 0; i < nang; i++) s += P[i * (N + 1) + n] * unpack(data[f * nang + i]);
            gsl_vector_set(re, n, creal(s));
            gsl_vector_set(im, n, cimag(s));
        }
        gsl_linalg_LU_svx(M, perm, re);
        gsl_linalg_LU_svx(M, perm, im);
        hankel(N, wavenumber(freqs[f]) * R, h, NULL);
        for (int n = 0; n < N; n++)
            modal[f * N + n] = pack((gsl_vector_get(re, n) + I * gsl_vector_get(im, n)) / h[n]);
        if (first < 0 && wavenumber(freqs[f]) * a >= katrans) first = f;
    }
    /* The piston's velocity coefficients. */
    double Pa[MAX_COEF + 2], V[MAX_COEF + 2];
    double sina = fmin(b / a, 1), cosa = sqrt(1 - sina * sina);
    gsl_sf_legendre_Pl_array(N + 1, cosa, Pa);
    for (int n = 0; n < N; n++) {
        V[n] = n == 0 ? (1 - cosa) / 2 : (Pa[n - 1] - Pa[n + 1]) / 2;
        if (dipole) V[n] = n % 2 ? 2 * V[n] : 0;
    }
    double gain = LFgain;
    if (first >= 0) {
        Complex unit[MAX_COEF];
        piston(V, N, freqs[first], a, f0, Q, 1, unit);
        double model = cabs(pressure(unit, N, 0, freqs[first], R));
        if (model > 0) gain = LFgain * cabs(pressure(modal + first * N, N, 0, freqs[first], R)) / model;
    }
    for (int f = 0; f < nfreq; f++)
        if (wavenumber(freqs[f]) * a < katrans) piston(V, N, freqs[f], a, f0, Q, gain, modal + f * N);
    gsl_vector_free(re);
    gsl_vector_free(im);
    gsl_permutation_free(perm);
    gsl_matrix_free(M);
    free(P);
}

Complex CalPolar(const Complex *A, int N, double theta, double f, double r, double a)
{
    return pack(pressure(A, N, theta, f, r));
}

/* Radial particle velocity at R. */
Complex CalVelocity(const Complex *A, int N, double theta, double f, double R)
{
    return pack(series(A, N, theta, f, R, 1) / (I * AIR_DENSITY * SOUND_SPEED));
}

/* Radiated power. */
double CalPower(const Complex *A, int N, double f, double a)
{
    double k = wavenumber(f), sum = 0;
    for (int n = 0; n < N; n++) sum += (A[n].re * A[n].re + A[n].im * A[n].im) / (2 * n + 1);
    return 2 * M_PI / (AIR_DENSITY * SOUND_SPEED * k * k) * sum;
}
