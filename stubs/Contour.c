/* Stand-in for the native Contour DLL that PlotFileViewControl calls through Declare. The real
 * library is a Windows DLL that can't be had here. Contouring is done for real: each grid cell is
 * split into two triangles with the surface linear over each, giving a line piece per triangle and
 * level and a filled piece per triangle and band, not joined. Drawing is a plain stand-in, not a
 * renderer: the canvas, axis, colour scale and label calls keep what they are given, the draw
 * calls count, and ContourAxisSimpleDraw, the last call of a plot, prints one line on standard
 * output that tells what the plot holds, then starts the counts again. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

enum { RC_OK = 0, RC_ERROR = -1, RC_NO_MEMORY = -2, RC_EXIST = 1, RC_NO_EXIST = 2 };
#define MAX_AXES 16

typedef struct { int count, color; double value, x[5], y[5]; } Piece;

static int exists, nX, nY;
static double *gridX, *gridY, *gridV;
static Piece *lines, *polygons;
static int lineCount, polygonCount, lineCapacity, polygonCapacity;

/* What the drawing calls were given. */
static int hdc;
static int width, height, xyRate, lineWidth, lineColor, textColor, fontHeight, polygonColor;
static int labelDecimals, scaleCount, scaleDecimals, scaleBoundaries, scaleMinColor, scaleMaxColor;
static int scaleColors[1024], axisCount, axisFontHeight[MAX_AXES], clipRegion;
static int polygonsDrawn, linesDrawn;
static double xMin, yMin, xMax, yMax, labelValue, scaleMin, scaleMax;
static char fontName[64], axisTitle[MAX_AXES][256];

int ContourCreate(void)
{
    if (exists)
        return RC_EXIST;
    exists = 1;
    return RC_OK;
}

int ContourDelete(void)
{
    if (!exists)
        return RC_NO_EXIST;
    free(gridX); free(gridY); free(gridV); free(lines); free(polygons);
    gridX = gridY = gridV = NULL;
    lines = polygons = NULL;
    nX = nY = lineCount = polygonCount = lineCapacity = polygonCapacity = 0;
    exists = 0;
    return RC_OK;
}

/* v[j * nx + i] is the value at (x[i], y[j]). */
int ContourSetGrid(int nx, int ny, const double *x, const double *y, const double *v)
{
    if (!exists)
        return RC_NO_EXIST;
    if (nx < 2 || ny < 2)
        return RC_ERROR;
    free(gridX); free(gridY); free(gridV);
    gridX = malloc(nx * sizeof(double));
    gridY = malloc(ny * sizeof(double));
    gridV = malloc((size_t)nx * ny * sizeof(double));
    if (!gridX || !gridY || !gridV) {
        nX = nY = 0;
        return RC_NO_MEMORY;
    }
    memcpy(gridX, x, nx * sizeof(double));
    memcpy(gridY, y, ny * sizeof(double));
    memcpy(gridV, v, (size_t)nx * ny * sizeof(double));
    nX = nx;
    nY = ny;
    return RC_OK;
}

int ContourGridGetMinMax(double *min, double *max)
{
    if (!exists)
        return RC_NO_EXIST;
    if (nX < 2)
        return RC_ERROR;
    *min = *max = gridV[0];
    for (int i = 1; i < nX * nY; i++) {
        if (gridV[i] < *min) *min = gridV[i];
        if (gridV[i] > *max) *max = gridV[i];
    }
    return RC_OK;
}

static Piece *add(Piece **list, int *count, int *capacity)
{
    if (*count == *capacity) {
        int grown = *capacity ? *capacity * 2 : 1024;
        Piece *p = realloc(*list, grown * sizeof(Piece));
        if (!p)
            return NULL;
        *list = p;
        *capacity = grown;
    }
    return &(*list)[(*count)++];
}

/* Keeps the part of polygon (x, y, v) where sign * (v - level) >= 0. */
static int clip(int n, double *x, double *y, double *v, double level, int sign)
{
    double cx[5], cy[5], cv[5];
    int m = 0;
    for (int i = 0; i < n; i++) {
        int j = (i + 1) % n;
        double a = sign * (v[i] - level), b = sign * (v[j] - level);
        if (a >= 0) {
            cx[m] = x[i]; cy[m] = y[i]; cv[m++] = v[i];
        }
        if (a * b < 0) {
            double t = a / (a - b);
            cx[m] = x[i] + t * (x[j] - x[i]);
            cy[m] = y[i] + t * (y[j] - y[i]);
            cv[m++] = level;
        }
    }
    memcpy(x, cx, m * sizeof(double));
    memcpy(y, cy, m * sizeof(double));
    memcpy(v, cv, m * sizeof(double));
    return m;
}

static int triangle(const double *tx, const double *ty, const double *tv, int n, const double *levels)
{
    for (int k = 0; k < n; k++) {
        double x[5], y[5], v[5];
        memcpy(x, tx, 3 * sizeof(double));
        memcpy(y, ty, 3 * sizeof(double));
        memcpy(v, tv, 3 * sizeof(double));
        /* The line where the surface equals the level: the clipped triangle's new vertices. */
        int m = clip(3, x, y, v, levels[k], 1), ends = 0;
        Piece line = { 2, 0, levels[k], { 0 }, { 0 } };
        for (int i = 0; i < m && ends < 2; i++)
            if (v[i] == levels[k]) {
                line.x[ends] = x[i];
                line.y[ends++] = y[i];
            }
        if (ends == 2 && (line.x[0] != line.x[1] || line.y[0] != line.y[1])) {
            Piece *p = add(&lines, &lineCount, &lineCapacity);
            if (!p)
                return RC_NO_MEMORY;
            *p = line;
        }
        if (k == n - 1)
            break;
        /* The band from levels[k] to levels[k + 1], coloured k. */
        double lo = levels[k] < levels[k + 1] ? levels[k] : levels[k + 1];
        double hi = levels[k] < levels[k + 1] ? levels[k + 1] : levels[k];
        memcpy(x, tx, 3 * sizeof(double));
        memcpy(y, ty, 3 * sizeof(double));
        memcpy(v, tv, 3 * sizeof(double));
        m = clip(clip(3, x, y, v, lo, 1), x, y, v, hi, -1);
        if (m >= 3) {
            Piece *p = add(&polygons, &polygonCount, &polygonCapacity);
            if (!p)
                return RC_NO_MEMORY;
            p->count = m;
            p->color = k;
            p->value = levels[k];
            memcpy(p->x, x, m * sizeof(double));
            memcpy(p->y, y, m * sizeof(double));
        }
    }
    return RC_OK;
}

int ContourCalculateContours(int n, const double *levels)
{
    if (!exists)
        return RC_NO_EXIST;
    if (nX < 2 || n < 1)
        return RC_ERROR;
    lineCount = polygonCount = 0;
    for (int j = 0; j + 1 < nY; j++)
        for (int i = 0; i + 1 < nX; i++) {
            double x[4] = { gridX[i], gridX[i + 1], gridX[i + 1], gridX[i] };
            double y[4] = { gridY[j], gridY[j], gridY[j + 1], gridY[j + 1] };
            double v[4] = { gridV[j * nX + i], gridV[j * nX + i + 1],
                            gridV[(j + 1) * nX + i + 1], gridV[(j + 1) * nX + i] };
            double x2[3] = { x[0], x[2], x[3] }, y2[3] = { y[0], y[2], y[3] };
            double v2[3] = { v[0], v[2], v[3] };
            if (triangle(x, y, v, n, levels) || triangle(x2, y2, v2, n, levels))
                return RC_NO_MEMORY;
        }
    return RC_OK;
}

int ContourGetPolylinesCount(void) { return lineCount; }
int ContourGetPolygonsCount(void) { return polygonCount; }

static int parameters(const Piece *list, int count, int idx, int *n, double *value)
{
    if (idx < 0 || idx >= count)
        return RC_ERROR;
    *n = list[idx].count;
    *value = list[idx].value;
    return list[idx].count;
}

static int vertices(const Piece *list, int count, int idx, int *n, double *x, double *y)
{
    if (idx < 0 || idx >= count)
        return RC_ERROR;
    *n = list[idx].count;
    memcpy(x, list[idx].x, *n * sizeof(double));
    memcpy(y, list[idx].y, *n * sizeof(double));
    return RC_OK;
}

int ContourGetPolylineParameters(int idx, int *n, double *value)
{
    return parameters(lines, lineCount, idx, n, value);
}

int ContourGetPolylineVertices(int idx, int *n, double *x, double *y)
{
    return vertices(lines, lineCount, idx, n, x, y);
}

int ContourGetPolygonsParameters(int idx, int *n, double *value)
{
    return parameters(polygons, polygonCount, idx, n, value);
}

int ContourGetPolygonVertices(int idx, int *n, double *x, double *y)
{
    return vertices(polygons, polygonCount, idx, n, x, y);
}

int ContourGetPolygonColorIndex(int idx)
{
    return idx >= 0 && idx < polygonCount ? polygons[idx].color : RC_ERROR;
}

/* The drawing stand-in. */
int ContourCanvasSetHDC(int h) { hdc = h; return RC_OK; }
int ContourCanvasSetXYRate(int rate) { xyRate = rate; return RC_OK; }
int ContourCanvasSetSize(int w, int h) { width = w; height = h; return RC_OK; }
int ContourCanvasSetFontHeight(int h) { fontHeight = h; return RC_OK; }
int ContourCanvasSetLineWidth(int w) { lineWidth = w; return RC_OK; }
int ContourCanvasSetLineColor(int color) { lineColor = color; return RC_OK; }
int ContourCanvasSetTextColor(int color) { textColor = color; return RC_OK; }
int ContourCanvasSetPolygonColorIndex(int idx) { polygonColor = idx; return RC_OK; }
int ContourCanvasSetLabelValue(double value) { labelValue = value; return RC_OK; }
int ContourLabelSetDecimalPlace(int n) { labelDecimals = n; return RC_OK; }
int ContourCreateClipRegion(void) { clipRegion = 1; return RC_OK; }
int ContourDeleteClipRegion(void) { clipRegion = 0; return RC_OK; }
int ContourColorScaleCreate(void) { scaleCount = 0; return RC_OK; }
int ContourColorScaleSetColorCount(int n) { scaleCount = n; return RC_OK; }
int ContourColorScaleSetDecimalPlace(int n) { scaleDecimals = n; return RC_OK; }
int ContourColorScaleSetShowItemBoundaries(int yes) { scaleBoundaries = yes; return RC_OK; }
int ContourColorScaleDraw(void) { return RC_OK; }
int ContourAxisCalculate(void) { return RC_OK; }

int ContourCanvasSetFontFaceName(const char *name)
{
    snprintf(fontName, sizeof fontName, "%s", name);
    return RC_OK;
}

int ContourCanvasSetLimits(double x1, double y1, double x2, double y2)
{
    xMin = x1; yMin = y1; xMax = x2; yMax = y2;
    return RC_OK;
}

int ContourCanvasDrawPolygonContour(int n, const double *x, const double *y)
{
    (void)x; (void)y;
    polygonsDrawn += n >= 3;
    return RC_OK;
}

int ContourCanvasDrawContour(int n, const double *x, const double *y)
{
    (void)x; (void)y;
    linesDrawn += n >= 2;
    return RC_OK;
}

int ContourColorScaleSetLimits(double min, double max)
{
    scaleMin = min; scaleMax = max;
    return RC_OK;
}

int ContourColorScaleSetMinMaxColors(int min, int max)
{
    scaleMinColor = min; scaleMaxColor = max;
    return RC_OK;
}

int ContourColorScaleSetColor(int idx, int color)
{
    if (idx < 0 || idx >= 1024)
        return RC_ERROR;
    scaleColors[idx] = color;
    return RC_OK;
}

int ContourAxisAdd(const char *type)
{
    (void)type;
    if (axisCount == MAX_AXES)
        return RC_ERROR;
    axisTitle[axisCount][0] = '\0';
    return axisCount++;
}

int ContourAxisSetTitle(int axis, const char *title)
{
    if (axis < 0 || axis >= axisCount)
        return RC_ERROR;
    snprintf(axisTitle[axis], sizeof axisTitle[axis], "%s", title);
    return RC_OK;
}

int ContourAxisSetFontHeight(int axis, int h)
{
    if (axis < 0 || axis >= axisCount)
        return RC_ERROR;
    axisFontHeight[axis] = h;
    return RC_OK;
}

int ContourAxisSimpleDraw(void)
{
    printf("Contour plot: canvas %d x %d, X %g to %g, Y %g to %g, %d polygons, %d lines, "
           "colour scale %g to %g in %d colours, axes", width, height, xMin, xMax, yMin, yMax,
           polygonsDrawn, linesDrawn, scaleMin, scaleMax, scaleCount);
    for (int i = 0; i < axisCount; i++)
        if (axisTitle[i][0])
            printf(" \"%s\"", axisTitle[i]);
    printf("\n");
    fflush(stdout);
    polygonsDrawn = linesDrawn = axisCount = 0;
    return RC_OK;
}
