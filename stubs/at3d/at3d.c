/* at3d stand-in: a small plain replacement for the native 3D conversion library that part 013 calls
   through At3dPrototypes (Declare ... Lib "at3d"; built by 013's project as libat3d.so). It keeps one
   scene of layers (name, vertices, polygons, material values), reads the VRML 2 IndexedFaceSet subset
   (one layer per Shape, DEF name, diffuseColor, transparency, point, coordIndex) and Wavefront OBJ
   (v, f, o/g, usemtl, mtllib with newmtl/Kd/d), writes OBJ (+ .mtl) and VRML 2 (nothing for an empty scene), answers layer, polygon,
   2D edge (faces through two points) and bounds queries, applies scale, rotations, merge and centring to the vertices and reduces
   polygons by dropping faces down to the asked number. Views, windows, flags and snapshots are
   no-ops or blank images. Numbers of types and material ids are those of At3dPrototypes. */
#include <ctype.h>
#include <math.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

enum { IN_WAVEFRONT = 38, OUT_VRML2 = 38, OUT_WAVEFRONT = 39, DIFFUSE = 3, TRANSP = 9 };
#define PUSH(p, n, x) do { if (!((n) & ((n) - 1))) p = realloc(p, 2 * ((n) + 1) * sizeof *(p)); (p)[(n)++] = (x); } while (0)

typedef struct { char name[80]; double *v; int *ix, *fc, nd, ni, nf, target, i1[16]; float f1[16], f3[16][3]; } Layer;
static Layer *L;
static int nl, sel;
static double cam[3];

static int add(const char *name) {
    L = realloc(L, (nl + 1) * sizeof *L);
    memset(&L[nl], 0, sizeof *L);
    snprintf(L[nl].name, 80, "%s", name);
    L[nl].f3[DIFFUSE][0] = L[nl].f3[DIFFUSE][1] = L[nl].f3[DIFFUSE][2] = 0.8f;
    return nl++;
}
static void drop(int i) {
    free(L[i].v); free(L[i].ix); free(L[i].fc);
    memmove(&L[i], &L[i + 1], (--nl - i) * sizeof *L);
}
static int find(const char *name) {
    for (int i = 0; i < nl; i++) if (!strncmp(L[i].name, name, 79)) return i;
    return -1;
}
/* min x,y,z then max x,y,z of one layer (or all for -1); zeros for none; returns the vertex count */
static int box(int l, double *b) {
    int n = 0;
    for (int k = 0; k < 3; k++) b[k] = 1e300, b[k + 3] = -1e300;
    for (int i = l < 0 ? 0 : l; i < (l < 0 ? nl : l + 1); i++)
        for (int j = 0; j < L[i].nd; j++, n++) {
            double x = L[i].v[j];
            if (x < b[j % 3]) b[j % 3] = x;
            if (x > b[j % 3 + 3]) b[j % 3 + 3] = x;
        }
    if (!n) memset(b, 0, 6 * sizeof *b);
    return n / 3;
}
static void rot(int a, double c, double s) {
    for (int i = 0; i < nl; i++)
        for (double *p = L[i].v; p < L[i].v + L[i].nd; p += 3) {
            double u = p[(a + 1) % 3], w = p[(a + 2) % 3];
            p[(a + 1) % 3] = u * c - w * s;
            p[(a + 2) % 3] = u * s + w * c;
        }
}

static char *P;
static char *tok(void) {
    static char t[256];
    int n = 0;
    for (;;) {
        while (*P && (isspace((unsigned char)*P) || *P == ',')) P++;
        if (*P != '#') break;
        while (*P && *P != '\n') P++;
    }
    if (!*P) return NULL;
    if (strchr("[]{}", *P)) t[n++] = *P++;
    else for (; *P && !isspace((unsigned char)*P) && !strchr(",[]{}#", *P); P++) if (n < 255) t[n++] = *P;
    t[n] = 0;
    return t;
}
static int readwrl(FILE *f) {
    char def[80] = "", *t, *buf;
    long size;
    int c = -1;
    fseek(f, 0, SEEK_END); size = ftell(f); rewind(f);
    P = buf = calloc(size + 1, 1);
    if (fread(buf, 1, size, f) != (size_t)size) size = 0;
    buf[size] = 0;
    while ((t = tok())) {
        if (!strcmp(t, "DEF")) {
            if (!(t = tok())) break;
            snprintf(def, 80, "%s", t);
            if (!(t = tok())) break;
            if (strcmp(t, "Shape") && strcmp(t, "Transform") && strcmp(t, "Group")) *def = 0;
        }
        if (!strcmp(t, "Shape")) {
            char nm[80];
            if (*def) snprintf(nm, 80, "%s", def); else snprintf(nm, 80, "Shape%d", nl);
            c = add(nm); *def = 0;
        } else if (c < 0) continue;
        else if (!strcmp(t, "diffuseColor")) for (int k = 0; k < 3 && (t = tok()); k++) L[c].f3[DIFFUSE][k] = atof(t);
        else if (!strcmp(t, "transparency") && (t = tok())) L[c].f1[TRANSP] = atof(t);
        else if (!strcmp(t, "point") && tok()) while ((t = tok()) && *t != ']') PUSH(L[c].v, L[c].nd, atof(t));
        else if (!strcmp(t, "coordIndex") && tok()) {
            int n = 0;
            while ((t = tok()) && *t != ']') {
                int i = atoi(t);
                if (i >= 0) { PUSH(L[c].ix, L[c].ni, i); n++; }
                else if (n) { PUSH(L[c].fc, L[c].nf, n); n = 0; }
            }
            if (n) PUSH(L[c].fc, L[c].nf, n);
        }
    }
    free(buf);
    return 1;
}

typedef struct { char name[80]; float kd[3], d; } Mtl;
typedef struct { double p[3]; int mark, loc; } Vert;
static int readobj(FILE *f, const char *fn) {
    char line[4096], nm[80], path[1024];
    Mtl *m = NULL; int nmt = 0;
    Vert *g = NULL; int ng = 0, c = -1;
    while (fgets(line, sizeof line, f)) {
        if (!strncmp(line, "v ", 2)) {
            Vert v = {{0, 0, 0}, 0, 0};
            sscanf(line + 2, "%lf %lf %lf", &v.p[0], &v.p[1], &v.p[2]);
            PUSH(g, ng, v);
        } else if ((!strncmp(line, "o ", 2) || !strncmp(line, "g ", 2)) && sscanf(line + 2, "%79s", nm) == 1) {
            if (c < 0 || L[c].nf) c = add(nm); else snprintf(L[c].name, 80, "%s", nm);
        } else if (!strncmp(line, "mtllib ", 7) && sscanf(line + 7, "%79s", nm) == 1) {
            FILE *mf;
            char *sl;
            snprintf(path, sizeof path, "%s", fn);
            sl = strrchr(path, '/');
            snprintf(sl ? sl + 1 : path, sizeof path - (sl ? sl + 1 - path : 0), "%s", nm);
            if (!(mf = fopen(path, "r"))) continue;
            while (fgets(line, sizeof line, mf)) {
                Mtl x = {"", {0.8f, 0.8f, 0.8f}, 1};
                if (sscanf(line, "newmtl %79s", x.name) == 1) PUSH(m, nmt, x);
                else if (nmt && line[0] == 'K') sscanf(line, "Kd %f %f %f", &m[nmt - 1].kd[0], &m[nmt - 1].kd[1], &m[nmt - 1].kd[2]);
                else if (nmt) sscanf(line, "d %f", &m[nmt - 1].d);
            }
            fclose(mf);
        } else if (!strncmp(line, "usemtl ", 7) && sscanf(line + 7, "%79s", nm) == 1) {
            if (c < 0) c = add(nm);
            for (int i = 0; i < nmt; i++)
                if (!strcmp(m[i].name, nm)) memcpy(L[c].f3[DIFFUSE], m[i].kd, sizeof m[i].kd), L[c].f1[TRANSP] = 1 - m[i].d;
        } else if (!strncmp(line, "f ", 2)) {
            int n = 0;
            if (c < 0) c = add("default");
            for (char *t = strtok(line + 2, " \t\r\n"); t; t = strtok(NULL, " \t\r\n")) {
                int i = atoi(t);
                i = i < 0 ? ng + i : i - 1;
                if (i < 0 || i >= ng) continue;
                if (g[i].mark != c + 1) {
                    g[i].mark = c + 1; g[i].loc = L[c].nd / 3;
                    for (int k = 0; k < 3; k++) PUSH(L[c].v, L[c].nd, g[i].p[k]);
                }
                PUSH(L[c].ix, L[c].ni, g[i].loc); n++;
            }
            if (n) PUSH(L[c].fc, L[c].nf, n);
        }
    }
    free(g); free(m);
    return 1;
}

static int writeobj(const char *fn) {
    char mt[1024], *dot, *base;
    FILE *o, *m;
    int off = 1;
    snprintf(mt, sizeof mt - 4, "%s", fn);
    if ((dot = strrchr(mt, '.')) && !strchr(dot, '/')) *dot = 0;
    strcat(mt, ".mtl");
    base = strrchr(mt, '/') ? strrchr(mt, '/') + 1 : mt;
    if (!(o = fopen(fn, "w"))) return 0;
    if (!(m = fopen(mt, "w"))) return fclose(o), 0;
    fprintf(o, "# at3d stand-in\nmtllib %s\n", base);
    for (Layer *l = L; l < L + nl; off += l->nd / 3, l++) {
        fprintf(o, "o %s\nusemtl %s\n", l->name, l->name);
        for (int j = 0; j < l->nd; j += 3) fprintf(o, "v %g %g %g\n", l->v[j], l->v[j + 1], l->v[j + 2]);
        for (int f = 0, k = 0; f < l->nf; f++) {
            fputs("f", o);
            for (int e = k + l->fc[f]; k < e; k++) fprintf(o, " %d", l->ix[k] + off);
            fputc('\n', o);
        }
        fprintf(m, "newmtl %s\nKd %g %g %g\nd %g\n\n", l->name, l->f3[DIFFUSE][0], l->f3[DIFFUSE][1], l->f3[DIFFUSE][2], 1 - l->f1[TRANSP]);
    }
    fclose(m);
    return !fclose(o);
}
static int writewrl(const char *fn) {
    FILE *o = fopen(fn, "w");
    if (!o) return 0;
    fprintf(o, "#VRML V2.0 utf8\n");
    for (Layer *l = L; l < L + nl; l++) {
        fprintf(o, "DEF %s Shape {\n appearance Appearance { material Material { diffuseColor %g %g %g transparency %g } }\n"
                   " geometry IndexedFaceSet {\n  coord Coordinate { point [", l->name, l->f3[DIFFUSE][0], l->f3[DIFFUSE][1], l->f3[DIFFUSE][2], l->f1[TRANSP]);
        for (int j = 0; j < l->nd; j += 3) fprintf(o, "\n   %g %g %g,", l->v[j], l->v[j + 1], l->v[j + 2]);
        fprintf(o, " ] }\n  coordIndex [");
        for (int f = 0, k = 0; f < l->nf; f++) {
            fputs("\n  ", o);
            for (int e = k + l->fc[f]; k < e; k++) fprintf(o, " %d", l->ix[k]);
            fputs(" -1,", o);
        }
        fprintf(o, " ]\n }\n}\n");
    }
    return !fclose(o);
}

/* scene */
int At3d_Clear(void) { while (nl) drop(nl - 1); return 1; }
int At3d_Start(void) { return At3d_Clear(); }
int At3d_Stop(void) { return At3d_Clear(); }
int At3d_Read(int type, const char *fn, double scale) {
    FILE *f = fopen(fn, "rb");
    int first = nl, r;
    if (!f) return 0;
    r = type == IN_WAVEFRONT ? readobj(f, fn) : readwrl(f);
    fclose(f);
    for (int i = first; i < nl; i++) for (int j = 0; j < L[i].nd; j++) L[i].v[j] *= scale;
    return r;
}
int At3d_Write(int type, const char *fn, double relative) {
    return !nl ? 0 : type == OUT_WAVEFRONT ? writeobj(fn) : type == OUT_VRML2 ? writewrl(fn) : 0;
}

/* layers */
int At3d_LayerCount(void) { return nl; }
int At3d_GetNextLayer(int it, char *name) {
    if (it < 0 || it >= nl) return 0;
    strncpy(name, L[it].name, 80);
    return it + 1;
}
int At3d_GetLayerParent(const char *name, char *parent) { memset(parent, 0, 80); return find(name) >= 0; }
int At3d_DeleteLayer(const char *name) {
    int i = find(name);
    if (i >= 0) drop(i);
    return i >= 0;
}
int At3d_Get_Layer_MinMax(const char *name, int *counts, double *d) {
    double b[6];
    int i = find(name);
    if (i < 0) return 0;
    memset(counts, 0, 5 * sizeof *counts);
    counts[3] = box(i, b);
    counts[4] = L[i].nf;
    for (int k = 0; k < 3; k++) d[2 * k] = b[k], d[2 * k + 1] = b[k + 3];
    return 1;
}
/* 2D edges: the layer's faces through two distinct points only ("0 1" or "0 0 1 1") */
int At3d_2DEdgeCount(const char *name) {
    int i = find(name), n = 0;
    for (int f = 0, k = 0; i >= 0 && f < L[i].nf; k += L[i].fc[f++]) {
        int d = 0;
        for (int a = k; a < k + L[i].fc[f]; a++) {
            int b = k;
            while (b < a && L[i].ix[b] != L[i].ix[a]) b++;
            d += b == a;
        }
        n += d == 2;
    }
    return n;
}
int At3d_ExtrudePseudo2D_SetLayer(const char *name) { return (sel = find(name)) >= 0; }
int At3d_ExtrudePseudo2D_Get_Mesh_Size(double *d) { return sel >= 0 && sel < nl ? box(sel, d), 1 : 0; }
int At3d_GetObjectMinMax(double *d) {
    double b[6];
    int n = box(-1, b);
    for (int k = 0; k < 3; k++) d[2 * k] = b[k], d[2 * k + 1] = b[k + 3];
    return n > 0;
}
/* minX, maxX, sizeX, minY, maxY, sizeY, minZ, maxZ, sizeZ of the scene */
int At3d_Get_Mesh_To_Landscape_Size(double *d) {
    double b[6];
    int n = box(-1, b);
    for (int k = 0; k < 3; k++) d[3 * k] = b[k], d[3 * k + 1] = b[k + 3], d[3 * k + 2] = b[k + 3] - b[k];
    return n > 0;
}

/* materials: per layer values by id */
static int mat(const char *name, int id) { int i = find(name); return id >= 0 && id < 16 ? i : -1; }
int At3d_GetMaterial_F1(const char *n, int id, float *v) { int i = mat(n, id); if (i >= 0) *v = L[i].f1[id]; return i >= 0; }
int At3d_GetMaterial_F3(const char *n, int id, float *v) { int i = mat(n, id); if (i >= 0) memcpy(v, L[i].f3[id], 3 * sizeof *v); return i >= 0; }
int At3d_GetMaterial_I1(const char *n, int id, int *v) { int i = mat(n, id); if (i >= 0) *v = L[i].i1[id]; return i >= 0; }
int At3d_SetMaterial_F1(const char *n, int id, float *v) { int i = mat(n, id); if (i >= 0) L[i].f1[id] = *v; return i >= 0; }
int At3d_SetMaterial_F3(const char *n, int id, float *v) { int i = mat(n, id); if (i >= 0) memcpy(L[i].f3[id], v, 3 * sizeof *v); return i >= 0; }
int At3d_SetMaterial_I1(const char *n, int id, int *v) { int i = mat(n, id); if (i >= 0) L[i].i1[id] = *v; return i >= 0; }
int At3d_TransferFrom_Start(int flag) { return 0; }
void At3d_TransferFrom_Stop(void) {}

/* polygon reduction: targets are set per layer and applied on stop by dropping the last faces */
int At3d_StartReducePolygons(int flag) { for (int i = 0; i < nl; i++) L[i].target = -1; return 1; }
int At3d_GetReducePolygonsData(const char *name, int *faces, int *verts, int *areaMax, int *areaMin) {
    int i = find(name);
    if (i < 0) return 0;
    *faces = L[i].nf; *verts = L[i].nd / 3; *areaMax = *areaMin = 0;
    return 1;
}
int At3d_SetReducePolygonsNumber(const char *name, int faces) {
    int i = find(name);
    if (i >= 0) L[i].target = faces;
    return i >= 0;
}
int At3d_StopReducePolygons(int flag) {
    for (Layer *l = L; l < L + nl; l++)
        if (l->target >= 0 && l->target < l->nf) {
            l->nf = l->target;
            l->ni = 0;
            for (int f = 0; f < l->nf; f++) l->ni += l->fc[f];
        }
    return 1;
}

/* transforms */
void At3d_ScaleObject(double *f) { for (int i = 0; i < nl; i++) for (int j = 0; j < L[i].nd; j++) L[i].v[j] *= f[j % 3]; }
void At3d_RotateObjectX_180(void) { rot(0, -1, 0); }
void At3d_RotateObjectX_90Plus(void) { rot(0, 0, 1); }
void At3d_RotateObjectX_90Minus(void) { rot(0, 0, -1); }
void At3d_RotateObjectY_90Plus(void) { rot(1, 0, 1); }
void At3d_RotateObjectY_90Minus(void) { rot(1, 0, -1); }
void At3d_RotateObjectZ_90Plus(void) { rot(2, 0, 1); }
void At3d_RotateObjectZ_90Minus(void) { rot(2, 0, -1); }
void At3d_RotateCamera(int mode, double x, double y, double z) { cam[0] = x, cam[1] = y, cam[2] = z; }
void At3d_RotateObjectXYZ(void) { for (int a = 0; a < 3; a++) if (cam[a]) rot(a, cos(cam[a] * M_PI / 180), sin(cam[a] * M_PI / 180)); }
void At3d_MergeObjects(int mode) {
    while (nl > 1) {
        Layer *a = &L[0], *b = &L[nl - 1];
        for (int k = 0; k < b->ni; k++) PUSH(a->ix, a->ni, b->ix[k] + a->nd / 3);
        for (int k = 0; k < b->nd; k++) PUSH(a->v, a->nd, b->v[k]);
        for (int k = 0; k < b->nf; k++) PUSH(a->fc, a->nf, b->fc[k]);
        drop(nl - 1);
    }
}
void At3d_SetObject_XYCenter_Z0(void) {
    double b[6], t[3];
    box(-1, b);
    t[0] = (b[0] + b[3]) / 2, t[1] = (b[1] + b[4]) / 2, t[2] = b[2];
    for (int i = 0; i < nl; i++) for (int j = 0; j < L[i].nd; j++) L[i].v[j] -= t[j % 3];
}

/* views, window, flags, textures, normals and snapshots: nothing to show here */
int At3d_Get_OGL_Snapshot(unsigned char *rgba, int w, int h) { memset(rgba, 0, (size_t)w * h * 4); return 1; }
int At3d_GetCameraInitialDistance(double *d) { return 0; }
#define NOP(n) void At3d_##n() {}
NOP(FormStyle) NOP(SetParent) NOP(SetCaption) NOP(WriteFlag) NOP(Relocate_Textures) NOP(VertNormCalculate) NOP(Erase_All_Lines)
NOP(ViewFront) NOP(ViewBack) NOP(ViewLeft) NOP(ViewRight) NOP(ViewTop) NOP(ViewBottom) NOP(ViewType) NOP(SetCameraDistance)
NOP(PanCamera) NOP(Size) NOP(Show) NOP(Hide) NOP(ZoomIn) NOP(ZoomOut) NOP(SetColorMap)
