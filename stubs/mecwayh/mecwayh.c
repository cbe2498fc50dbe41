/*
 * mecwayh.c - stand-in for the program's native curved-shell library "mecwayh.dll".
 *
 * The original library is not available. This is a small replacement, built as
 * libmecwayh.so, which Mono finds beside Bridador.exe for Declare ... Lib "mecwayh.dll".
 * It holds the entry points CurvedShellDll.vb has callers for (CurvedShell.vb,
 * LittleMatrix.vb, IncompatibleHex8.vb, CurvedShell6.vb, CurvedShell8.vb); each computes what its
 * managed twin computes, or for MITC6a and MITC8, which have none, the standard scheme:
 *   Shell_Create, Shell_Delete                 keep a shell's node coordinates and directors
 *   MidsurfaceNormal                           CurvedShell.MidsurfaceNormal
 *   CovariantBasis                             CurvedShell.CovariantBasis
 *   CovariantStrainDirectInterpolation         CurvedShell.CovariantStrainDirectInterpolation
 *   TransformStrainDisplacementAndDoubleShear  CurvedShell.TransformStrainDisplacementAndDoubleShear
 *   StrainDisplacementShearMitc6a              transverse shear rows of CurvedShell6 (MITC6a tying)
 *   Mitc8Points1to4, Mitc8Points5to8           in-layer tying of CurvedShell8 (MITC8)
 *   Mitc8ShearPoints, Mitc8StrainDisplacementShear  transverse shear tying of CurvedShell8 (MITC8)
 *   AddMatrixTimesScalar                       M += s O
 *   BTDB6                                      K += s B^T D B (CurvedShell.StiffnessMatrix)
 *
 * Node arrays are 1-based (slot 0 unused). Matrices are column-major; strain-displacement
 * matrices are 6 x (6 * nodes) with six dofs per node (three translations, three rotations)
 * and rows in the order 11, 22, 33, 12, 23, 13.
 * Shapes by node count: 3 TRI3 (nodes at (0,0), (1,0), (0,1)); 4 QUAD4 (counter-clockwise
 * from (-1,-1)); 6 TRI6 and 8 QUAD8 in the program's order, corner and midside nodes
 * alternating around the element from the first corner (TRI6 corners at (0,0), (1,0),
 * (0,1); QUAD8 corners as QUAD4).
 */

#include <stdlib.h>
#include <math.h>

#define MAX_NODES 8

typedef struct {
    int numNodes;
    double x[MAX_NODES + 1][3];        /* node coordinates */
    double director[MAX_NODES + 1][3]; /* unit directors */
} Shell;

/* Shape functions N and their derivatives Nr, Ns at (r, s), 1-based. */
static void ShapeFunctions(int numNodes, double r, double s, double *N, double *Nr, double *Ns)
{
    int i;
    switch (numNodes) {
    case 3:
        N[1] = 1 - r - s; Nr[1] = -1; Ns[1] = -1;
        N[2] = r;         Nr[2] = 1;  Ns[2] = 0;
        N[3] = s;         Nr[3] = 0;  Ns[3] = 1;
        break;
    case 4: {
        static const double nodeR[5] = {0, -1, 1, 1, -1};
        static const double nodeS[5] = {0, -1, -1, 1, 1};
        for (i = 1; i <= 4; i++) {
            N[i] = 0.25 * (1 + nodeR[i] * r) * (1 + nodeS[i] * s);
            Nr[i] = 0.25 * nodeR[i] * (1 + nodeS[i] * s);
            Ns[i] = 0.25 * nodeS[i] * (1 + nodeR[i] * r);
        }
        break;
    }
    case 6: {
        double l1 = 1 - r - s, l2 = r, l3 = s;
        N[1] = l1 * (2 * l1 - 1); Nr[1] = 1 - 4 * l1;      Ns[1] = 1 - 4 * l1;
        N[2] = 4 * l1 * l2;       Nr[2] = 4 * (l1 - l2);   Ns[2] = -4 * l2;
        N[3] = l2 * (2 * l2 - 1); Nr[3] = 4 * l2 - 1;      Ns[3] = 0;
        N[4] = 4 * l2 * l3;       Nr[4] = 4 * l3;          Ns[4] = 4 * l2;
        N[5] = l3 * (2 * l3 - 1); Nr[5] = 0;               Ns[5] = 4 * l3 - 1;
        N[6] = 4 * l3 * l1;       Nr[6] = -4 * l3;         Ns[6] = 4 * (l1 - l3);
        break;
    }
    case 8: {
        static const double nodeR[9] = {0, -1, 0, 1, 1, 1, 0, -1, -1};
        static const double nodeS[9] = {0, -1, -1, -1, 0, 1, 1, 1, 0};
        for (i = 1; i <= 8; i++) {
            double ri = nodeR[i], si = nodeS[i];
            if (ri != 0 && si != 0) {
                N[i] = 0.25 * (1 + ri * r) * (1 + si * s) * (ri * r + si * s - 1);
                Nr[i] = 0.25 * ri * (1 + si * s) * (2 * ri * r + si * s);
                Ns[i] = 0.25 * si * (1 + ri * r) * (ri * r + 2 * si * s);
            } else if (ri == 0) {
                N[i] = 0.5 * (1 - r * r) * (1 + si * s);
                Nr[i] = -r * (1 + si * s);
                Ns[i] = 0.5 * si * (1 - r * r);
            } else {
                N[i] = 0.5 * (1 + ri * r) * (1 - s * s);
                Nr[i] = 0.5 * ri * (1 - s * s);
                Ns[i] = -s * (1 + ri * r);
            }
        }
        break;
    }
    }
}

/* Covariant basis g1, g2, g3 (0-based vectors) at (r, s, t), x = sum N (X + t h/2 d). */
static void Basis(const Shell *shell, double r, double s, double t, double h, double g[3][3])
{
    double N[MAX_NODES + 1], Nr[MAX_NODES + 1], Ns[MAX_NODES + 1];
    int node, k;

    ShapeFunctions(shell->numNodes, r, s, N, Nr, Ns);
    for (k = 0; k < 3; k++) g[0][k] = g[1][k] = g[2][k] = 0.0;
    for (node = 1; node <= shell->numNodes; node++) {
        for (k = 0; k < 3; k++) {
            double lever = t / 2 * h * shell->director[node][k];
            g[0][k] += Nr[node] * (shell->x[node][k] + lever);
            g[1][k] += Ns[node] * (shell->x[node][k] + lever);
            g[2][k] += N[node] * h / 2 * shell->director[node][k];
        }
    }
}

/* Contracted row of the symmetric tensor pair (a, b), 1-based: 11 12 13 / 22 23 / 33. */
static int Contract(int a, int b)
{
    static const int map[4][4] = {{0, 0, 0, 0}, {0, 1, 4, 6}, {0, 4, 2, 5}, {0, 6, 5, 3}};
    return map[a][b];
}

/* Element (row, col), 1-based, of a column-major matrix with the given number of rows. */
#define AT(matrix, rows, row, col) ((matrix)[((row) - 1) + (size_t)(rows) * ((col) - 1)])

void *Shell_Create(int numNodes, double *x, double *y, double *z, double *dx, double *dy, double *dz)
{
    Shell *shell;
    int node;

    if (numNodes != 3 && numNodes != 4 && numNodes != 6 && numNodes != 8) return NULL;
    shell = calloc(1, sizeof(Shell));
    if (!shell) return NULL;
    shell->numNodes = numNodes;
    for (node = 1; node <= numNodes; node++) {
        shell->x[node][0] = x[node];
        shell->x[node][1] = y[node];
        shell->x[node][2] = z[node];
        shell->director[node][0] = dx[node];
        shell->director[node][1] = dy[node];
        shell->director[node][2] = dz[node];
    }
    return shell;
}

void Shell_Delete(void *value)
{
    free(value);
}

/* Unit normal dx/dr x dx/ds of the node surface; its sign follows the node order. */
void MidsurfaceNormal(void *value, double r, double s, double *vx, double *vy, double *vz)
{
    const Shell *shell = value;
    double N[MAX_NODES + 1], Nr[MAX_NODES + 1], Ns[MAX_NODES + 1];
    double dr[3] = {0, 0, 0}, ds[3] = {0, 0, 0}, n[3], length;
    int node, k;

    ShapeFunctions(shell->numNodes, r, s, N, Nr, Ns);
    for (node = 1; node <= shell->numNodes; node++) {
        for (k = 0; k < 3; k++) {
            dr[k] += Nr[node] * shell->x[node][k];
            ds[k] += Ns[node] * shell->x[node][k];
        }
    }
    n[0] = dr[1] * ds[2] - dr[2] * ds[1];
    n[1] = dr[2] * ds[0] - dr[0] * ds[2];
    n[2] = dr[0] * ds[1] - dr[1] * ds[0];
    length = sqrt(n[0] * n[0] + n[1] * n[1] + n[2] * n[2]);
    *vx = n[0] / length;
    *vy = n[1] / length;
    *vz = n[2] / length;
}

/* g1, g2, g3 into basis[1..3], [4..6], [7..9]; h is the effective thickness. */
void CovariantBasis(void *value, double r, double s, double t, double h, double *basis)
{
    double g[3][3];
    int i, k;

    Basis(value, r, s, t, h, g);
    basis[0] = 0.0;
    for (i = 0; i < 3; i++) {
        for (k = 0; k < 3; k++) basis[1 + 3 * i + k] = g[i][k];
    }
}

/*
 * Covariant strain-displacement rows rowFrom..rowTo (contracted numbering) at (r, s, t).
 * The pairs 11, 12, 13, 22, 23 are built; row 33 stays zero.
 */
void CovariantStrainDirectInterpolation(void *value, double r, double s, double t, double h,
                                        int rowFrom, int rowTo, double *B)
{
    const Shell *shell = value;
    int numNodes = shell->numNodes, columns = 6 * numNodes;
    double N[MAX_NODES + 1], Nr[MAX_NODES + 1], Ns[MAX_NODES + 1];
    double basis[3][3], g[4][3];
    int rowU, rowV, node, i, k;

    ShapeFunctions(numNodes, r, s, N, Nr, Ns);
    Basis(shell, r, s, t, h, basis);
    for (i = 1; i <= 3; i++) {
        for (k = 0; k < 3; k++) g[i][k] = basis[i - 1][k];
    }
    for (i = 0; i < 6 * columns; i++) B[i] = 0.0;

    for (rowU = 1; rowU <= 2; rowU++) {
        for (rowV = rowU; rowV <= 3; rowV++) {
            int row = Contract(rowU, rowV);
            if (row < rowFrom || row > rowTo) continue;
            for (node = 1; node <= numNodes; node++) {
                int start = 6 * (node - 1);
                const double *d = shell->director[node];
                double dN[4] = {0.0, Nr[node], Ns[node], 0.0};
                /* d x g for g = g(rowV) and g(rowU) */
                double dxgV[3], dxgU[3];
                dxgV[0] = g[rowV][2] * d[1] - g[rowV][1] * d[2];
                dxgV[1] = g[rowV][0] * d[2] - g[rowV][2] * d[0];
                dxgV[2] = g[rowV][1] * d[0] - g[rowV][0] * d[1];
                dxgU[0] = g[rowU][2] * d[1] - g[rowU][1] * d[2];
                dxgU[1] = g[rowU][0] * d[2] - g[rowU][2] * d[0];
                dxgU[2] = g[rowU][1] * d[0] - g[rowU][0] * d[1];
                for (k = 0; k < 3; k++) {
                    AT(B, 6, row, start + 1 + k) = 0.5 * (dN[rowU] * g[rowV][k] + dN[rowV] * g[rowU][k]);
                    AT(B, 6, row, start + 4 + k) = h / 4 * t * dN[rowU] * dxgV[k];
                    if (rowV == 3) {
                        /* the director term differentiated with respect to t */
                        AT(B, 6, row, start + 4 + k) += h / 4 * N[node] * dxgU[k];
                    } else {
                        AT(B, 6, row, start + 4 + k) += h / 4 * t * dN[rowV] * dxgU[k];
                    }
                }
            }
        }
    }
}

/*
 * Transverse shear rows 23 and 13 (rows 5 and 6) of the 6-node triangle at (r, s) by the
 * MITC6a tying. The covariant e_rt (row 13) and e_st (row 23) are taken from the direct
 * interpolation at t = 0 at the tying points and interpolated with the assumed fields
 *   e_rt = a1 + b1 r + c1 s + s (d r + e s)
 *   e_st = a2 + b2 r + c2 s - r (d r + e s)
 * whose eight coefficients are fixed by e_rt at the two edge points of s = 0, e_st at those of
 * r = 0, e_st - e_rt (the tangential strain) at those of r + s = 1, all at 1/2 -+ 1/(2 sqrt 3)
 * along the edge, and e_rt and e_st at the centroid. The other rows stay zero.
 */
void StrainDisplacementShearMitc6a(void *value, double r, double s, double h, double *result)
{
    const Shell *shell = value;
    int columns = 6 * shell->numNodes;
    const double root3 = sqrt(3.0);
    const double lo = 0.5 - 0.5 / root3, hi = 0.5 + 0.5 / root3;
    /* tying points: s = 0 edge, r = 0 edge, r + s = 1 edge (by s), centroid */
    double pointR[7], pointS[7];
    double B[7][36 * MAX_NODES];
    int point, col;

    pointR[0] = lo;  pointS[0] = 0;
    pointR[1] = hi;  pointS[1] = 0;
    pointR[2] = 0;   pointS[2] = lo;
    pointR[3] = 0;   pointS[3] = hi;
    pointR[4] = hi;  pointS[4] = lo;
    pointR[5] = lo;  pointS[5] = hi;
    pointR[6] = 1.0 / 3; pointS[6] = 1.0 / 3;
    for (point = 0; point < 7; point++) {
        CovariantStrainDirectInterpolation(value, pointR[point], pointS[point], 0.0, h, 5, 6, B[point]);
    }

    for (col = 0; col < 6 * columns; col++) result[col] = 0.0;
    for (col = 1; col <= columns; col++) {
        double rtLo = AT(B[0], 6, 6, col), rtHi = AT(B[1], 6, 6, col);
        double stLo = AT(B[2], 6, 5, col), stHi = AT(B[3], 6, 5, col);
        double qLo = AT(B[4], 6, 5, col) - AT(B[4], 6, 6, col);
        double qHi = AT(B[5], 6, 5, col) - AT(B[5], 6, 6, col);
        double rtCentre = AT(B[6], 6, 6, col), stCentre = AT(B[6], 6, 5, col);
        double a1, b1, c1, a2, b2, c2, d, e, q0, q1, p1, p2, k1, k2, sumDE;

        /* e_rt along s = 0 and e_st along r = 0 */
        b1 = root3 * (rtHi - rtLo);
        a1 = 0.5 * (rtLo + rtHi) - 0.5 * b1;
        c2 = root3 * (stHi - stLo);
        a2 = 0.5 * (stLo + stHi) - 0.5 * c2;
        /* e_st - e_rt along r + s = 1 is q0 + q1 s */
        q1 = root3 * (qHi - qLo);
        q0 = 0.5 * (qLo + qHi) - 0.5 * q1;
        /* centroid: c1 / 3 + (d + e) / 9 = p1 and b2 / 3 - (d + e) / 9 = p2 */
        p1 = rtCentre - a1 - b1 / 3;
        p2 = stCentre - a2 - c2 / 3;
        /* edge r + s = 1: b2 - d = k1 and d - e - c1 - b2 = k2 */
        k1 = q0 - a2 + a1 + b1;
        k2 = q1 - c2 - b1;
        sumDE = 9 * (p2 - p1) - 6 * k1 - 3 * k2;
        c1 = 3 * p1 - sumDE / 3;
        b2 = 3 * p2 + sumDE / 3;
        d = b2 - k1;
        e = sumDE - d;

        AT(result, 6, 6, col) = a1 + b1 * r + c1 * s + s * (d * r + e * s);
        AT(result, 6, 5, col) = a2 + b2 * r + c2 * s - r * (d * r + e * s);
    }
}

/* Contravariant basis gu[i] with gu[i] . g[j] = delta_ij. */
static void Contravariant(double g[3][3], double gu[3][3])
{
    int i, k;
    double volume;

    for (i = 0; i < 3; i++) {
        const double *a = g[(i + 1) % 3], *b = g[(i + 2) % 3];
        gu[i][0] = a[1] * b[2] - a[2] * b[1];
        gu[i][1] = a[2] * b[0] - a[0] * b[2];
        gu[i][2] = a[0] * b[1] - a[1] * b[0];
    }
    volume = g[0][0] * gu[0][0] + g[0][1] * gu[0][1] + g[0][2] * gu[0][2];
    for (i = 0; i < 3; i++) {
        for (k = 0; k < 3; k++) gu[i][k] /= volume;
    }
}

/*
 * MITC8 in-layer strains (rows 11, 22, 12). Tying points 1-4 are the 2 x 2 Gauss points
 * (-a,-a), (a,-a), (a,a), (-a,a), a = 1/sqrt 3; points 5-8 are the edge midpoints (0,-1),
 * (1,0), (0,1), (-1,0). The base field is the Cartesian in-layer strain bilinear through points
 * 1-4, in the covariant basis where it is wanted (e_rs is this alone). e_rr gains c (s^2 - 1/3)
 * and e_ss c (r^2 - 1/3), c fixed by the mean of the direct value at points 5 and 7 (6 and 8),
 * so e_rr spans 1, r, s, rs, s^2 and e_ss 1, r, s, rs, r^2.
 */
static const double mitc8SignR[5] = {0, -1, 1, 1, -1};
static const double mitc8SignS[5] = {0, -1, -1, 1, 1};

/* Covariant in-layer components (11, 22, 12) at basis g of the Cartesian field bilinear
 * through eGlobal[1..4] at (r, s), column col. */
static void Mitc8Base(const double *const *eGlobal, double r, double s, double g[3][3], int col, double out[3])
{
    static const int pairA[3] = {1, 2, 1}, pairB[3] = {1, 2, 2};
    const double root3 = sqrt(3.0);
    double E[3][3];
    int point, pair, i, j;

    for (i = 1; i <= 3; i++) {
        for (j = 1; j <= 3; j++) {
            E[i - 1][j - 1] = 0.0;
            for (point = 1; point <= 4; point++) {
                double weight = 0.25 * (1 + mitc8SignR[point] * r * root3) * (1 + mitc8SignS[point] * s * root3);
                E[i - 1][j - 1] += weight * AT(eGlobal[point], 6, Contract(i, j), col);
            }
        }
    }
    for (pair = 0; pair < 3; pair++) {
        const double *ga = g[pairA[pair] - 1], *gb = g[pairB[pair] - 1];
        out[pair] = 0.0;
        for (i = 0; i < 3; i++) {
            for (j = 0; j < 3; j++) out[pair] += ga[i] * E[i][j] * gb[j];
        }
    }
}

/* Mitc8Points1to4: the Cartesian in-layer strain tensor at (r, s, t) of the direct
 * interpolation, rows xx, yy, zz, xy, yz, xz. */
void Mitc8Points1to4(void *value, double r, double s, double t, double h, double *result)
{
    const Shell *shell = value;
    int columns = 6 * shell->numNodes;
    double B[36 * MAX_NODES], g[3][3], gu[3][3];
    int col, i, j, a, b;

    CovariantStrainDirectInterpolation(value, r, s, t, h, 1, 4, B);
    Basis(shell, r, s, t, h, g);
    Contravariant(g, gu);
    for (i = 0; i < 6 * columns; i++) result[i] = 0.0;
    for (col = 1; col <= columns; col++) {
        for (i = 1; i <= 3; i++) {
            for (j = i; j <= 3; j++) {
                double sum = 0.0;
                for (a = 1; a <= 2; a++) {
                    for (b = 1; b <= 2; b++) {
                        sum += AT(B, 6, Contract(a, b), col) * gu[a - 1][i - 1] * gu[b - 1][j - 1];
                    }
                }
                AT(result, 6, Contract(i, j), col) = sum;
            }
        }
    }
}

/*
 * Mitc8Points5to8: what tying point samplingPoint (5-8) adds to the in-layer strains at
 * (r, s, t), from eGlobal1..4 (Mitc8Points1to4 at points 1-4): a quarter of the base field, and
 * for e_rr (points 5, 7) or e_ss (6, 8) 3/4 (s^2 - 1/3) or 3/4 (r^2 - 1/3) times the direct
 * value less the base field at the point (same t). The four summed give the assumed field.
 */
void Mitc8Points5to8(void *value, int samplingPoint, const double *eGlobal1, const double *eGlobal2,
                     const double *eGlobal3, const double *eGlobal4, double r, double s, double t,
                     double h, double *result)
{
    static const double pointR[9] = {0, 0, 0, 0, 0, 0, 1, 0, -1};
    static const double pointS[9] = {0, 0, 0, 0, 0, -1, 0, 1, 0};
    const Shell *shell = value;
    int columns = 6 * shell->numNodes;
    const double *eGlobal[5] = {NULL, eGlobal1, eGlobal2, eGlobal3, eGlobal4};
    int tiedRow = (samplingPoint % 2) ? 1 : 2;
    double factor = 0.75 * ((tiedRow == 1 ? s * s : r * r) - 1.0 / 3);
    double B[36 * MAX_NODES], g[3][3], gPoint[3][3], base[3], basePoint[3];
    int col, i;

    Basis(shell, r, s, t, h, g);
    Basis(shell, pointR[samplingPoint], pointS[samplingPoint], t, h, gPoint);
    CovariantStrainDirectInterpolation(value, pointR[samplingPoint], pointS[samplingPoint], t, h, tiedRow, tiedRow, B);
    for (i = 0; i < 6 * columns; i++) result[i] = 0.0;
    for (col = 1; col <= columns; col++) {
        Mitc8Base(eGlobal, r, s, g, col, base);
        Mitc8Base(eGlobal, pointR[samplingPoint], pointS[samplingPoint], gPoint, col, basePoint);
        AT(result, 6, 1, col) = 0.25 * base[0];
        AT(result, 6, 2, col) = 0.25 * base[1];
        AT(result, 6, 4, col) = 0.25 * base[2];
        AT(result, 6, tiedRow, col) += factor * (AT(B, 6, tiedRow, col) - basePoint[tiedRow - 1]);
    }
}

/*
 * MITC8 transverse shear. e_rt (row 6) lies in span {1, r, s, rs, s^2} and is tied to the
 * direct interpolation (t = 0) at the two Gauss points of each edge s = -1 and s = 1 and by its
 * mean over the element; e_st (row 5) likewise with r and s exchanged. pointR[1..4] and
 * pointS[1..4] hold the four edge tying points.
 *
 * Mitc8ShearPoints: row strainComponent of tying value samplingPoint: 1-4 the direct value at
 * (pointR, pointS) of that point, 5 the mean over the element by the index x index Gauss rule.
 * The other rows stay zero.
 */
void Mitc8ShearPoints(void *value, int samplingPoint, const double *pointR, const double *pointS,
                      int strainComponent, int index, double h, double *result)
{
    static const double gaussPoint[4][3] = {{0, 0, 0}, {0, 0, 0}, {-0.57735026918962576, 0.57735026918962576, 0},
                                            {-0.7745966692414834, 0, 0.7745966692414834}};
    static const double gaussWeight[4][3] = {{0, 0, 0}, {2, 0, 0}, {1, 1, 0},
                                             {0.55555555555555556, 0.88888888888888889, 0.55555555555555556}};
    const Shell *shell = value;
    int columns = 6 * shell->numNodes;
    double B[36 * MAX_NODES];
    int col, i, j;

    for (i = 0; i < 6 * columns; i++) result[i] = 0.0;
    if (samplingPoint <= 4) {
        CovariantStrainDirectInterpolation(value, pointR[samplingPoint], pointS[samplingPoint], 0.0, h,
                                           strainComponent, strainComponent, B);
        for (col = 1; col <= columns; col++) AT(result, 6, strainComponent, col) = AT(B, 6, strainComponent, col);
        return;
    }
    for (i = 0; i < index; i++) {
        for (j = 0; j < index; j++) {
            double w = gaussWeight[index][i] * gaussWeight[index][j] / 4;
            CovariantStrainDirectInterpolation(value, gaussPoint[index][i], gaussPoint[index][j], 0.0, h,
                                               strainComponent, strainComponent, B);
            for (col = 1; col <= columns; col++) AT(result, 6, strainComponent, col) += w * AT(B, 6, strainComponent, col);
        }
    }
}

/*
 * Mitc8StrainDisplacementShear: row strainComponent of the assumed field, the sum over the five
 * tying values of Mitc8ShearPoints times the interpolation functions hRT[1..5] at the point.
 */
void Mitc8StrainDisplacementShear(void *value, const double *pointR, const double *pointS,
                                  int strainComponent, int index, double h, const double *hRT, double *result)
{
    const Shell *shell = value;
    int columns = 6 * shell->numNodes;
    double tied[36 * MAX_NODES];
    int point, col, i;

    for (i = 0; i < 6 * columns; i++) result[i] = 0.0;
    for (point = 1; point <= 5; point++) {
        Mitc8ShearPoints(value, point, pointR, pointS, strainComponent, index, h, tied);
        for (col = 1; col <= columns; col++) AT(result, 6, strainComponent, col) += hRT[point] * AT(tied, 6, strainComponent, col);
    }
}

/*
 * Bbar = tensor transform of the rows of B by the 3 x 3 transform T, then rows 4-6
 * doubled (tensor to engineering shear).
 */
void TransformStrainDisplacementAndDoubleShear(void *value, const double *B, const double *transform, double *result)
{
    const Shell *shell = value;
    static const int tensorRow[7] = {0, 1, 2, 3, 1, 2, 1};
    static const int tensorCol[7] = {0, 1, 2, 3, 2, 3, 3};
    int columns = 6 * shell->numNodes;
    int voigt, i, j, col;

    for (i = 0; i < 6 * columns; i++) result[i] = 0.0;
    for (voigt = 1; voigt <= 6; voigt++) {
        for (i = 1; i <= 3; i++) {
            for (j = 1; j <= 3; j++) {
                int row = Contract(i, j);
                double factor = AT(transform, 3, tensorRow[voigt], i) * AT(transform, 3, tensorCol[voigt], j);
                for (col = 1; col <= columns; col++) {
                    AT(result, 6, voigt, col) += AT(B, 6, row, col) * factor;
                }
            }
        }
    }
    for (voigt = 4; voigt <= 6; voigt++) {
        for (col = 1; col <= columns; col++) AT(result, 6, voigt, col) *= 2;
    }
}

/* matrix += scalar * otherMatrix over size values. */
void AddMatrixTimesScalar(double *matrix, const double *otherMatrix, double scalar, int size)
{
    int i;
    for (i = 0; i < size; i++) matrix[i] += scalar * otherMatrix[i];
}

/* K (m x m) += scalar * B^T D B, with B 6 x m and D 6 x 6. */
void BTDB6(double *K, const double *B, const double *D, double scalar, int m)
{
    double *DB = malloc(6 * (size_t)m * sizeof(double));
    int i, j, a, b;

    if (!DB) return;
    for (j = 1; j <= m; j++) {
        for (a = 1; a <= 6; a++) {
            double sum = 0.0;
            for (b = 1; b <= 6; b++) sum += AT(D, 6, a, b) * AT(B, 6, b, j);
            AT(DB, 6, a, j) = sum;
        }
    }
    for (j = 1; j <= m; j++) {
        for (i = 1; i <= m; i++) {
            double sum = 0.0;
            for (a = 1; a <= 6; a++) sum += AT(B, 6, a, i) * AT(DB, 6, a, j);
            AT(K, m, i, j) += scalar * sum;
        }
    }
    free(DB);
}
