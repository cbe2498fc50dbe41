/*
 * mecwayd.c - stand-in for the program's native solver library "mecwayd.dll".
 *
 * The original library is not available. This is a small replacement, built as
 * libmecwayd.so, which Mono finds beside Bridador.exe for DllImport("mecwayd.dll").
 * It holds the entry points the MathDll wrappers (MathDll*.vb) have callers for, and
 * hands the work to Debian's libraries:
 *   PardisoSymmetric            sparse symmetric solve        CHOLMOD (UMFPACK if not positive definite)
 *   PardisoUnsym                sparse unsymmetric solve      UMFPACK
 *   ArpackReal                  sparse eigenvalues (modes, buckling, complex as real 2N embedding)
 *                                                             ARPACK dsaupd/dseupd, shift-invert
 *   SolveLAPACKReal             dense real eigenvalues        LAPACK dspgvx
 *   EigenComplex                dense complex eigenvalues     LAPACK zhpgvx
 *   SolveGeneralLinear          dense linear solve            LAPACK dgesv
 *   qrdecompose                 QR used as a rank estimate    LAPACK dgeqp3
 *   matrixmatrix                dense matrix product          BLAS dgemm
 *   SparseMatrixVectorMultiply  symmetric sparse product      plain loop
 *
 * Conventions of the callers: sparse matrices are 1-based CSR (ia holds n+1 row starts,
 * ja the column numbers); symmetric ones hold the upper triangle only. Packed matrices
 * are LAPACK 'U' packed, dense ones column-major. Arrays the callers pass as input are
 * pinned managed arrays and are never written here.
 * Error codes follow the PARDISO numbers the callers read (MathDll.ThrowPardisoError):
 * 0 ok, -2 out of memory, -4 zero pivot (singular matrix), -1 other solver failure.
 */

#include <stdlib.h>
#include <string.h>
#include <math.h>
#include <cblas.h>
#include <lapacke.h>
#include <cholmod.h>
#include <umfpack.h>
#include <arpack/arpack.h>

#define ERROR_OK 0
#define ERROR_OTHER (-1)
#define ERROR_MEMORY (-2)
#define ERROR_ZERO_PIVOT (-4)
#define ERROR_NOT_POSDEF 1 /* internal: not positive definite, factored by LU */

/* A pivot below this fraction of its diagonal entry counts as zero. */
#define ZERO_PIVOT_RATIO 1e-10

typedef struct {
    double re, im;
} Complex16;

/* ---- LU factors of a general sparse matrix (UMFPACK) ---- */

typedef struct {
    int n;
    int *colStart, *rowIndex;
    double *values;
    void *numeric;
} LuSolver;

static int UmfpackError(int status)
{
    if (status == UMFPACK_WARNING_singular_matrix) return ERROR_ZERO_PIVOT;
    if (status == UMFPACK_ERROR_out_of_memory) return ERROR_MEMORY;
    return ERROR_OTHER;
}

/* Factors the n x n matrix given as nz triplets (0-based row, column, value; duplicates add up). */
static int LuFactor(LuSolver *lu, int n, int nz, const int *rows, const int *cols, const double *vals)
{
    void *symbolic = NULL;
    int status;

    memset(lu, 0, sizeof(*lu));
    lu->n = n;
    lu->colStart = malloc((n + 1) * sizeof(int));
    lu->rowIndex = malloc((nz > 0 ? nz : 1) * sizeof(int));
    lu->values = malloc((nz > 0 ? nz : 1) * sizeof(double));
    if (!lu->colStart || !lu->rowIndex || !lu->values) return ERROR_MEMORY;

    status = umfpack_di_triplet_to_col(n, n, nz, rows, cols, vals,
                                       lu->colStart, lu->rowIndex, lu->values, NULL);
    if (status != UMFPACK_OK) return UmfpackError(status);
    status = umfpack_di_symbolic(n, n, lu->colStart, lu->rowIndex, lu->values, &symbolic, NULL, NULL);
    if (status != UMFPACK_OK) return UmfpackError(status);
    status = umfpack_di_numeric(lu->colStart, lu->rowIndex, lu->values, symbolic, &lu->numeric, NULL, NULL);
    umfpack_di_free_symbolic(&symbolic);
    if (status != UMFPACK_OK) return UmfpackError(status);
    return ERROR_OK;
}

static void LuSolve(LuSolver *lu, const double *b, double *x)
{
    umfpack_di_solve(UMFPACK_A, lu->colStart, lu->rowIndex, lu->values, x, b, lu->numeric, NULL, NULL);
}

static void LuFree(LuSolver *lu)
{
    if (lu->numeric) umfpack_di_free_numeric(&lu->numeric);
    free(lu->colStart);
    free(lu->rowIndex);
    free(lu->values);
    memset(lu, 0, sizeof(*lu));
}

/* ---- factors of a symmetric sparse matrix: Cholesky (CHOLMOD), else LU ---- */

typedef struct {
    int n;
    cholmod_common common;
    cholmod_factor *factor; /* set when the matrix is positive definite */
    LuSolver lu;            /* used otherwise */
} SymSolver;

/*
 * Reads the pivots D(k) of a simplicial LDL' factor against the diagonal of A, as a pivoting
 * direct solver does: a pivot that is zero next to its own diagonal entry (the dof depends on
 * the others, e.g. a rigid-body motion) is a zero pivot; a negative one means A is not
 * positive definite and is factored by LU instead.
 */
static int SymPivots(cholmod_factor *factor, int n, const int *ia, const int *ja, const double *a)
{
    const int *lp = factor->p, *perm = factor->Perm;
    const double *lx = factor->x;
    int k, q, negative = 0;

    for (k = 0; k < n; k++) {
        int row = perm ? perm[k] : k;
        double pivot = lx[lp[k]], diagonal = 0.0;
        for (q = ia[row] - 1; q < ia[row + 1] - 1; q++) {
            if (ja[q] - 1 == row) diagonal = a[q];
        }
        if (fabs(pivot) <= ZERO_PIVOT_RATIO * fabs(diagonal)) return ERROR_ZERO_PIVOT;
        if (pivot < 0) negative = 1;
    }
    return negative ? ERROR_NOT_POSDEF : ERROR_OK;
}

/*
 * Factors the symmetric matrix given by its upper triangle in 1-based CSR.
 * Read column by column, that is the lower triangle in CSC, which CHOLMOD takes as is.
 */
static int SymFactor(SymSolver *solver, int n, const int *ia, const int *ja, const double *a)
{
    int nz = ia[n] - 1;
    int i, k, result;
    cholmod_sparse *matrix;

    memset(solver, 0, sizeof(*solver));
    solver->n = n;
    cholmod_start(&solver->common);
    solver->common.print = 0;

    matrix = cholmod_allocate_sparse(n, n, nz, 0, 1, -1, CHOLMOD_REAL, &solver->common);
    if (!matrix) return ERROR_MEMORY;
    for (i = 0; i <= n; i++) ((int *)matrix->p)[i] = ia[i] - 1;
    for (k = 0; k < nz; k++) {
        ((int *)matrix->i)[k] = ja[k] - 1;
        ((double *)matrix->x)[k] = a[k];
    }

    /* Simplicial LDL': its pivots D(k) are read below. */
    solver->common.supernodal = CHOLMOD_SIMPLICIAL;
    solver->factor = cholmod_analyze(matrix, &solver->common);
    if (solver->factor) cholmod_factorize(matrix, solver->factor, &solver->common);
    cholmod_free_sparse(&matrix, &solver->common);
    if (solver->common.status == CHOLMOD_OK && solver->factor) {
        result = SymPivots(solver->factor, n, ia, ja, a);
        if (result != ERROR_NOT_POSDEF) return result;
        solver->common.status = CHOLMOD_NOT_POSDEF;
    }
    if (solver->factor) cholmod_free_factor(&solver->factor, &solver->common);
    if (solver->common.status != CHOLMOD_NOT_POSDEF) {
        return solver->common.status == CHOLMOD_OUT_OF_MEMORY ? ERROR_MEMORY : ERROR_OTHER;
    }

    /* Not positive definite: LU with pivoting on the whole matrix. */
    {
        int *rows = malloc(2 * (nz > 0 ? nz : 1) * sizeof(int));
        int *cols = malloc(2 * (nz > 0 ? nz : 1) * sizeof(int));
        double *vals = malloc(2 * (nz > 0 ? nz : 1) * sizeof(double));
        int count = 0;
        if (!rows || !cols || !vals) {
            free(rows); free(cols); free(vals);
            return ERROR_MEMORY;
        }
        for (i = 0; i < n; i++) {
            for (k = ia[i] - 1; k < ia[i + 1] - 1; k++) {
                int j = ja[k] - 1;
                rows[count] = i; cols[count] = j; vals[count] = a[k]; count++;
                if (j != i) {
                    rows[count] = j; cols[count] = i; vals[count] = a[k]; count++;
                }
            }
        }
        result = LuFactor(&solver->lu, n, count, rows, cols, vals);
        free(rows); free(cols); free(vals);
        return result;
    }
}

static void SymSolve(SymSolver *solver, const double *b, double *x)
{
    if (solver->factor) {
        cholmod_dense rhs, *solution;
        memset(&rhs, 0, sizeof(rhs));
        rhs.nrow = solver->n;
        rhs.ncol = 1;
        rhs.nzmax = solver->n;
        rhs.d = solver->n;
        rhs.x = (double *)b;
        rhs.xtype = CHOLMOD_REAL;
        rhs.dtype = CHOLMOD_DOUBLE;
        solution = cholmod_solve(CHOLMOD_A, solver->factor, &rhs, &solver->common);
        if (solution) {
            memcpy(x, solution->x, solver->n * sizeof(double));
            cholmod_free_dense(&solution, &solver->common);
        }
    } else {
        LuSolve(&solver->lu, b, x);
    }
}

static void SymFree(SymSolver *solver)
{
    if (solver->factor) cholmod_free_factor(&solver->factor, &solver->common);
    cholmod_finish(&solver->common);
    LuFree(&solver->lu);
}

/* y = A x with A symmetric, upper triangle in 1-based CSR. */
static void SymMultiply(int n, const double *a, const int *ia, const int *ja, const double *x, double *y)
{
    int i, k;
    for (i = 0; i < n; i++) y[i] = 0.0;
    for (i = 0; i < n; i++) {
        for (k = ia[i] - 1; k < ia[i + 1] - 1; k++) {
            int j = ja[k] - 1;
            y[i] += a[k] * x[j];
            if (j != i) y[j] += a[k] * x[i];
        }
    }
}

/* ---- entry points ---- */

/* Solves K x = b for nrhs right-hand sides (each contiguous); K symmetric, upper CSR. */
void PardisoSymmetric(int *n, const double *a, const int *ia, const int *ja, int *nrhs,
                      const double *b, double *x, int *err)
{
    SymSolver solver;
    int r;

    *err = SymFactor(&solver, *n, ia, ja, a);
    if (*err == ERROR_OK) {
        for (r = 0; r < *nrhs; r++) SymSolve(&solver, b + (size_t)r * *n, x + (size_t)r * *n);
    }
    SymFree(&solver);
}

/* Solves A x = b for nrhs right-hand sides (each contiguous); A general, full CSR. */
void PardisoUnsym(int *n, const double *a, const int *ia, const int *ja, int *nrhs,
                  const double *b, double *x, int *err)
{
    int nz = ia[*n] - 1;
    int *rows = malloc((nz > 0 ? nz : 1) * sizeof(int));
    int *cols = malloc((nz > 0 ? nz : 1) * sizeof(int));
    LuSolver lu;
    int i, k, r;

    memset(&lu, 0, sizeof(lu));
    if (!rows || !cols) {
        *err = ERROR_MEMORY;
    } else {
        for (i = 0; i < *n; i++) {
            for (k = ia[i] - 1; k < ia[i + 1] - 1; k++) {
                rows[k] = i;
                cols[k] = ja[k] - 1;
            }
        }
        *err = LuFactor(&lu, *n, nz, rows, cols, a);
        if (*err == ERROR_OK) {
            for (r = 0; r < *nrhs; r++) LuSolve(&lu, b + (size_t)r * *n, x + (size_t)r * *n);
        }
    }
    LuFree(&lu);
    free(rows);
    free(cols);
}

/*
 * The nev eigenpairs of K v = lambda M v nearest sigma (ARPACK shift-invert, mode 3).
 * With buckling set, K v = lambda G v with G passed as mass (buckling mode 4).
 * K and M share the pattern ia/ja. evals come out ascending, evecs n x nev column-major.
 * info is ARPACK's code; dsserr the code of the factorization of K - sigma M.
 */
void ArpackReal(int *nev, int *n, const int *ia, const int *ja, const double *mass,
                const double *stiff, int *info, int *dsserr, int *ncv, double *sigma,
                double *evals, double *evecs, int *buckling)
{
    int size = *n, numValues = *nev, basisSize = *ncv;
    int nz = ia[size] - 1;
    const double *bMatrix = *buckling ? stiff : mass;
    int lworkl = basisSize * (basisSize + 8);
    double *shifted = malloc((nz > 0 ? nz : 1) * sizeof(double));
    double *resid = malloc(size * sizeof(double));
    double *basis = malloc((size_t)size * basisSize * sizeof(double));
    double *workd = malloc(3 * (size_t)size * sizeof(double));
    double *workl = malloc(lworkl * sizeof(double));
    double *temp = malloc(size * sizeof(double));
    double *values = malloc(basisSize * sizeof(double));
    double *vectors = malloc((size_t)size * basisSize * sizeof(double));
    int *select = calloc(basisSize, sizeof(int));
    int iparam[11] = {0}, ipntr[11] = {0};
    int ido = 0, status = 0, found, i, j, k;
    SymSolver solver;

    *info = 0;
    *dsserr = ERROR_OK;
    memset(&solver, 0, sizeof(solver));
    if (!shifted || !resid || !basis || !workd || !workl || !temp || !values || !vectors || !select) {
        *dsserr = ERROR_MEMORY;
        goto done;
    }
    for (k = 0; k < nz; k++) shifted[k] = stiff[k] - *sigma * mass[k];
    *dsserr = SymFactor(&solver, size, ia, ja, shifted);
    if (*dsserr != ERROR_OK) goto done;

    iparam[0] = 1;                     /* exact shifts */
    iparam[2] = 1000;                  /* maximum iterations */
    iparam[6] = *buckling ? 4 : 3;     /* buckling or shift-invert mode */
    do {
        dsaupd_c(&ido, "G", size, "LM", numValues, 0.0, resid, basisSize, basis, size,
                 iparam, ipntr, workd, workl, lworkl, &status);
        if (ido == -1) {               /* y = OP x = (K - sigma M)^-1 B x */
            SymMultiply(size, bMatrix, ia, ja, workd + ipntr[0] - 1, temp);
            SymSolve(&solver, temp, workd + ipntr[1] - 1);
        } else if (ido == 1) {         /* B x is already in workd(ipntr(3)) */
            SymSolve(&solver, workd + ipntr[2] - 1, workd + ipntr[1] - 1);
        } else if (ido == 2) {         /* y = B x */
            SymMultiply(size, bMatrix, ia, ja, workd + ipntr[0] - 1, workd + ipntr[1] - 1);
        }
    } while (ido == -1 || ido == 1 || ido == 2);
    if (status < 0) {
        *info = status;
        goto done;
    }
    *info = status;

    dseupd_c(1, "A", select, values, vectors, size, *sigma, "G", size, "LM", numValues, 0.0,
             resid, basisSize, basis, size, iparam, ipntr, workd, workl, lworkl, &status);
    if (status != 0) {
        *info = status;
        goto done;
    }

    /* Converged pairs in ascending order (selection sort on the few values). */
    found = iparam[4] < numValues ? iparam[4] : numValues;
    for (i = 0; i < found; i++) {
        int best = i;
        for (j = i + 1; j < found; j++) {
            if (values[j] < values[best]) best = j;
        }
        if (best != i) {
            double swap = values[i];
            values[i] = values[best];
            values[best] = swap;
            for (k = 0; k < size; k++) {
                swap = vectors[(size_t)i * size + k];
                vectors[(size_t)i * size + k] = vectors[(size_t)best * size + k];
                vectors[(size_t)best * size + k] = swap;
            }
        }
        evals[i] = values[i];
        memcpy(evecs + (size_t)i * size, vectors + (size_t)i * size, size * sizeof(double));
    }

done:
    if (solver.n > 0) SymFree(&solver);
    free(shifted); free(resid); free(basis); free(workd); free(workl);
    free(temp); free(values); free(vectors); free(select);
}

/* Eigenpairs il..iu of A z = w B z; A, B real symmetric 'U' packed, B positive definite. */
void SolveLAPACKReal(int *n, double *ap, double *bp, int *il, int *iu, double *w, double *z, int *info)
{
    size_t packed = (size_t)*n * (*n + 1) / 2;
    double *a = malloc(packed * sizeof(double));
    double *b = malloc(packed * sizeof(double));
    int *ifail = malloc(*n * sizeof(int));
    int found = 0;

    if (!a || !b || !ifail) {
        *info = LAPACK_WORK_MEMORY_ERROR;
    } else {
        memcpy(a, ap, packed * sizeof(double));
        memcpy(b, bp, packed * sizeof(double));
        *info = LAPACKE_dspgvx(LAPACK_COL_MAJOR, 1, 'V', 'I', 'U', *n, a, b, 0.0, 0.0, *il, *iu,
                               2 * LAPACKE_dlamch('S'), &found, w, z, *n, ifail);
    }
    free(a); free(b); free(ifail);
}

/* Eigenpairs il..iu of A z = w B z; A, B complex Hermitian 'U' packed, B positive definite. */
void EigenComplex(int *n, Complex16 *ap, Complex16 *bp, int *il, int *iu, double *w, Complex16 *z, int *info)
{
    size_t packed = (size_t)*n * (*n + 1) / 2;
    lapack_complex_double *a = malloc(packed * sizeof(lapack_complex_double));
    lapack_complex_double *b = malloc(packed * sizeof(lapack_complex_double));
    int *ifail = malloc(*n * sizeof(int));
    int found = 0;

    if (!a || !b || !ifail) {
        *info = LAPACK_WORK_MEMORY_ERROR;
    } else {
        memcpy(a, ap, packed * sizeof(Complex16));
        memcpy(b, bp, packed * sizeof(Complex16));
        *info = LAPACKE_zhpgvx(LAPACK_COL_MAJOR, 1, 'V', 'I', 'U', *n, a, b, 0.0, 0.0, *il, *iu,
                               2 * LAPACKE_dlamch('S'), &found, w, (lapack_complex_double *)z, *n, ifail);
    }
    free(a); free(b); free(ifail);
}

/*
 * Solves A x = rhs, with A n x n read row by row (equation i is row i).
 * The first argument is always 1 from the callers.
 */
void SolveGeneralLinear(unsigned char flag, int *n, const double *a, const double *rhs, double *x, int *err)
{
    double *copy = malloc((size_t)*n * *n * sizeof(double));
    int *pivots = malloc(*n * sizeof(int));

    (void)flag;
    if (!copy || !pivots) {
        *err = LAPACK_WORK_MEMORY_ERROR;
    } else {
        memcpy(copy, a, (size_t)*n * *n * sizeof(double));
        memcpy(x, rhs, *n * sizeof(double));
        *err = LAPACKE_dgesv(LAPACK_ROW_MAJOR, *n, 1, copy, *n, pivots, x, 1);
    }
    free(copy); free(pivots);
}

/*
 * QR with column pivoting of the m x n column-major a (overwritten by the factors);
 * r (length m) gets the diagonal of R, largest first, zero past min(m, n).
 */
void qrdecompose(int *m, int *n, double *a, double *r)
{
    int rows = *m, cols = *n;
    int count = rows < cols ? rows : cols;
    int *pivots = calloc(cols > 0 ? cols : 1, sizeof(int));
    double *tau = malloc((count > 0 ? count : 1) * sizeof(double));
    int i;

    for (i = 0; i < rows; i++) r[i] = 0.0;
    if (pivots && tau && count > 0) {
        if (LAPACKE_dgeqp3(LAPACK_COL_MAJOR, rows, cols, a, rows, pivots, tau) == 0) {
            for (i = 0; i < count; i++) r[i] = a[i + (size_t)i * rows];
        }
    }
    free(pivots); free(tau);
}

/* c (m x n) += alpha op(a) op(b), all column-major; op transposes when the flag is 1. */
void matrixmatrix(int *transa, int *transb, int *m, int *n, int *k, double *alpha,
                  const double *a, const double *b, double *c)
{
    if (*m <= 0 || *n <= 0 || *k <= 0) return;
    cblas_dgemm(CblasColMajor, *transa ? CblasTrans : CblasNoTrans, *transb ? CblasTrans : CblasNoTrans,
                *m, *n, *k, *alpha, a, *transa ? *k : *m, b, *transb ? *n : *k, 1.0, c, *m);
}

/* y = A x, A symmetric with its upper triangle in 1-based CSR, m rows. */
void SparseMatrixVectorMultiply(int *m, const double *a, const int *ia, const int *ja, const double *x, double *y)
{
    SymMultiply(*m, a, ia, ja, x, y);
}
