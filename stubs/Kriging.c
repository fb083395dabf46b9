/* Stand-in for the native Kriging DLL that PlotFileViewControl calls through Declare. The real
 * library is a Windows DLL that can't be had here; this one does ordinary kriging for real, in a
 * native thread, with only the functions the control calls.
 * Defaults: spherical model, nugget 0, sill 1, range 1, block kriging off.
 * Block kriging estimates each node as the mean of the point estimates at a 2 x 2 discretisation
 * of the grid cell centred on it. */
#include <math.h>
#include <pthread.h>
#include <stdlib.h>
#include <string.h>

enum { RC_OK = 0, RC_ERROR = -1, RC_NO_MEMORY = -2, RC_EXIST = 1, RC_NO_EXIST = 2 };
enum { MODEL_LINEAR, MODEL_SPHER, MODEL_EXPON, MODEL_GAUSS };

static int exists, model = MODEL_SPHER, block, nData, nX, nY;
static double range = 1, nugget = 0, sill = 1;
static double *dataX, *dataY, *dataZ, *gridX, *gridY, *values;
static double *matrix; /* (nData + 1) x (nData + 1): the variogram system with its Lagrange row */
static int *pivots;
static pthread_t worker;
static int started;
static volatile int running, progress;

/* Every set call waits for a running calculation to end first. */
static void wait_worker(void)
{
    if (started) {
        pthread_join(worker, NULL);
        started = 0;
    }
}

static double variogram(double h)
{
    double r = range > 0 ? h / range : INFINITY;
    if (h == 0)
        return 0;
    switch (model) {
    case MODEL_LINEAR: return nugget + sill * r;
    case MODEL_EXPON: return nugget + sill * (1 - exp(-3 * r));
    case MODEL_GAUSS: return nugget + sill * (1 - exp(-3 * r * r));
    default: return nugget + sill * (r < 1 ? 1.5 * r - 0.5 * r * r * r : 1);
    }
}

/* LU factorisation with partial pivoting, in place. */
static void factorise(int n)
{
    for (int k = 0; k < n; k++) {
        int p = k;
        for (int i = k + 1; i < n; i++)
            if (fabs(matrix[i * n + k]) > fabs(matrix[p * n + k]))
                p = i;
        pivots[k] = p;
        if (p != k)
            for (int j = 0; j < n; j++) {
                double t = matrix[k * n + j];
                matrix[k * n + j] = matrix[p * n + j];
                matrix[p * n + j] = t;
            }
        for (int i = k + 1; i < n; i++) {
            double f = matrix[i * n + k] /= matrix[k * n + k];
            for (int j = k + 1; j < n; j++)
                matrix[i * n + j] -= f * matrix[k * n + j];
        }
    }
}

static void solve(int n, double *b)
{
    for (int k = 0; k < n; k++) {
        double t = b[k];
        b[k] = b[pivots[k]];
        b[pivots[k]] = t;
    }
    for (int i = 1; i < n; i++)
        for (int j = 0; j < i; j++)
            b[i] -= matrix[i * n + j] * b[j];
    for (int i = n - 1; i >= 0; i--) {
        for (int j = i + 1; j < n; j++)
            b[i] -= matrix[i * n + j] * b[j];
        b[i] /= matrix[i * n + i];
    }
}

static void *calculate(void *unused)
{
    int n = nData + 1;
    double *b = malloc(n * sizeof(double));
    double cellX = block && nX > 1 ? gridX[1] - gridX[0] : 0;
    double cellY = block && nY > 1 ? gridY[1] - gridY[0] : 0;
    int sub = block ? 2 : 1;
    (void)unused;
    for (int i = 0; i < nData; i++) {
        for (int j = 0; j < nData; j++)
            matrix[i * n + j] = variogram(hypot(dataX[i] - dataX[j], dataY[i] - dataY[j]));
        matrix[i * n + nData] = matrix[nData * n + i] = 1;
    }
    matrix[nData * n + nData] = 0;
    factorise(n);
    for (int row = 0; row < nY; row++)
        for (int col = 0; col < nX; col++) {
            /* The right-hand side averaged over the cell's sub-points gives the mean of their
             * point estimates. */
            memset(b, 0, n * sizeof(double));
            for (int s = 0; s < sub * sub; s++) {
                double x = gridX[col] + (s % 2 - 0.5) * cellX / 2;
                double y = gridY[row] + (s / 2 - 0.5) * cellY / 2;
                for (int i = 0; i < nData; i++)
                    b[i] += variogram(hypot(dataX[i] - x, dataY[i] - y)) / (sub * sub);
            }
            b[nData] = 1;
            solve(n, b);
            double estimate = 0;
            for (int i = 0; i < nData; i++)
                estimate += b[i] * dataZ[i];
            values[row * nX + col] = estimate;
            progress++;
        }
    free(b);
    running = 0;
    return NULL;
}

int KrigingCreate(void)
{
    if (exists)
        return RC_EXIST;
    exists = 1;
    return RC_OK;
}

int KrigingDelete(void)
{
    if (!exists)
        return RC_NO_EXIST;
    wait_worker();
    free(dataX); free(dataY); free(dataZ); free(matrix); free(pivots);
    free(gridX); free(gridY); free(values);
    dataX = dataY = dataZ = matrix = gridX = gridY = values = NULL;
    pivots = NULL;
    nData = nX = nY = progress = 0;
    exists = 0;
    return RC_OK;
}

int KrigingSetData(int n, const double *x, const double *y, const double *z)
{
    if (!exists)
        return RC_NO_EXIST;
    wait_worker();
    if (n < 1)
        return RC_ERROR;
    free(dataX); free(dataY); free(dataZ); free(matrix); free(pivots);
    dataX = malloc(n * sizeof(double));
    dataY = malloc(n * sizeof(double));
    dataZ = malloc(n * sizeof(double));
    matrix = malloc((size_t)(n + 1) * (n + 1) * sizeof(double));
    pivots = malloc((n + 1) * sizeof(int));
    if (!dataX || !dataY || !dataZ || !matrix || !pivots) {
        nData = 0;
        return RC_NO_MEMORY;
    }
    memcpy(dataX, x, n * sizeof(double));
    memcpy(dataY, y, n * sizeof(double));
    memcpy(dataZ, z, n * sizeof(double));
    nData = n;
    return RC_OK;
}

double KrigingSetRange(double d)
{
    if (!exists)
        return RC_NO_EXIST;
    wait_worker();
    range = d;
    return RC_OK;
}

double KrigingGetRange(void)
{
    return exists ? range : RC_NO_EXIST;
}

int KrigingSetModel(int n)
{
    if (!exists)
        return RC_NO_EXIST;
    wait_worker();
    model = n;
    return RC_OK;
}

int KrigingGetModel(void)
{
    return exists ? model : RC_NO_EXIST;
}

double KrigingSetSill(double c0, double c1)
{
    if (!exists)
        return RC_NO_EXIST;
    wait_worker();
    nugget = c0;
    sill = c1;
    return RC_OK;
}

double KrigingGetSill(double *c0, double *c1)
{
    if (!exists)
        return RC_NO_EXIST;
    *c0 = nugget;
    *c1 = sill;
    return RC_OK;
}

int KrigingSetBlockKriging(int n)
{
    if (!exists)
        return RC_NO_EXIST;
    wait_worker();
    block = n;
    return RC_OK;
}

int KrigingSetGridCoordinate(int columns, const double *x, int rows, const double *y)
{
    if (!exists)
        return RC_NO_EXIST;
    wait_worker();
    if (columns < 1 || rows < 1)
        return RC_ERROR;
    free(gridX); free(gridY); free(values);
    gridX = malloc(columns * sizeof(double));
    gridY = malloc(rows * sizeof(double));
    values = calloc((size_t)columns * rows, sizeof(double));
    if (!gridX || !gridY || !values) {
        nX = nY = 0;
        return RC_NO_MEMORY;
    }
    memcpy(gridX, x, columns * sizeof(double));
    memcpy(gridY, y, rows * sizeof(double));
    nX = columns;
    nY = rows;
    return RC_OK;
}

int KrigingGetMaxProgressBar(void)
{
    return exists ? nX * nY * 100 : RC_NO_EXIST;
}

int KrigingGetCurrentProgress(void)
{
    return exists ? progress : RC_NO_EXIST;
}

int KrigingCalculateInThread(void)
{
    if (!exists)
        return RC_NO_EXIST;
    wait_worker();
    if (nData < 1 || nX < 1)
        return RC_ERROR;
    memset(values, 0, (size_t)nX * nY * sizeof(double));
    progress = 0;
    running = 1;
    if (pthread_create(&worker, NULL, calculate, NULL) != 0) {
        running = 0;
        return RC_ERROR;
    }
    started = 1;
    return RC_OK;
}

int KrigingIsFinish(void)
{
    if (!exists)
        return RC_NO_EXIST;
    return running ? 0 : 1;
}

/* Copies the estimates as they stand, v[row * nX + column], without waiting. */
int KrigingGetValues(double *v)
{
    if (!exists)
        return RC_NO_EXIST;
    if (!values)
        return RC_ERROR;
    memcpy(v, values, (size_t)nX * nY * sizeof(double));
    return RC_OK;
}
