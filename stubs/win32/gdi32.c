/* STAND-IN for Windows' Gdi32.dll: CreateRoundRectRgn, whose region handle the client gives to
 * Region.FromHrgn. On Mono a region handle is a region of libgdiplus (GdipCreateRegionHrgn copies
 * the region it points at), so the rounded rectangle is built there: a path of four corner arcs
 * (ellipses w x h), closed, made a region; DeleteObject deletes such a region. */
#include <dlfcn.h>
#include <stdint.h>
typedef int (*create_path_t)(int, void **);
typedef int (*add_arc_t)(void *, int, int, int, int, float, float);
typedef int (*path_t)(void *);
typedef int (*region_path_t)(void *, void **);

intptr_t CreateRoundRectRgn(int left, int top, int right, int bottom, int w, int h) {
    void *gdiplus = dlopen("libgdiplus.so.0", RTLD_NOW);
    if (!gdiplus || right <= left || bottom <= top) return 0;
    create_path_t create_path = (create_path_t)dlsym(gdiplus, "GdipCreatePath");
    add_arc_t arc = (add_arc_t)dlsym(gdiplus, "GdipAddPathArcI");
    path_t close_figure = (path_t)dlsym(gdiplus, "GdipClosePathFigure");
    path_t delete_path = (path_t)dlsym(gdiplus, "GdipDeletePath");
    region_path_t region_path = (region_path_t)dlsym(gdiplus, "GdipCreateRegionPath");
    void *path = 0, *region = 0;
    if (create_path(0, &path) != 0) return 0;
    arc(path, left, top, w, h, 180, 90);
    arc(path, right - w, top, w, h, 270, 90);
    arc(path, right - w, bottom - h, w, h, 0, 90);
    arc(path, left, bottom - h, w, h, 90, 90);
    close_figure(path);
    region_path(path, &region);
    delete_path(path);
    return (intptr_t)region;
}

/* DeleteObject frees the region handle once Region.FromHrgn has copied it. */
int DeleteObject(intptr_t handle) {
    void *gdiplus = dlopen("libgdiplus.so.0", RTLD_NOW);
    int (*delete_region)(void *) = gdiplus ? (int (*)(void *))dlsym(gdiplus, "GdipDeleteRegion") : 0;
    return handle && delete_region && delete_region((void *)handle) == 0;
}
