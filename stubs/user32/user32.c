/* Stand-in for user32.dll: the five functions Form1 declares, done with XCB against the X
 * display that Mono's WinForms draws on. A window handle is an X window id. XCB hands errors
 * back per request, so a handle that is no window answers FALSE without X error output. */
#include <stdint.h>
#include <stdlib.h>
#include <xcb/xcb.h>

typedef struct { int32_t x, y; } POINT;
typedef struct { int32_t left, top, right, bottom; } RECT;

static xcb_connection_t *conn;

/* Opens the connection on first use, from DISPLAY, as Mono's WinForms does. */
static void connect_once(void) {
    if (!conn) conn = xcb_connect(NULL, NULL);
}

/* Geometry of a window; NULL when the handle is no window. The caller frees the reply. */
static xcb_get_geometry_reply_t *geometry(intptr_t hwnd) {
    if (hwnd <= 0 || hwnd > UINT32_MAX) return NULL;
    connect_once();
    xcb_generic_error_t *err = NULL;
    xcb_get_geometry_reply_t *g = xcb_get_geometry_reply(conn, xcb_get_geometry(conn, (xcb_window_t)hwnd), &err);
    free(err);
    return g;
}

intptr_t GetForegroundWindow(void) {
    connect_once();
    xcb_get_input_focus_reply_t *f = xcb_get_input_focus_reply(conn, xcb_get_input_focus(conn), NULL);
    intptr_t focus = f && f->focus > XCB_INPUT_FOCUS_POINTER_ROOT ? f->focus : 0;
    free(f);
    return focus;
}

int SetForegroundWindow(int32_t hwnd) {
    xcb_get_geometry_reply_t *g = geometry((uint32_t)hwnd);
    if (!g) return 0;
    /* Raise the top-level window that holds it, then give the window itself the focus. */
    xcb_window_t top = (uint32_t)hwnd, root = g->root;
    free(g);
    for (;;) {
        xcb_query_tree_reply_t *t = xcb_query_tree_reply(conn, xcb_query_tree(conn, top), NULL);
        if (!t) return 0;
        xcb_window_t parent = t->parent;
        free(t);
        if (parent == root || parent == XCB_NONE) break;
        top = parent;
    }
    uint32_t above = XCB_STACK_MODE_ABOVE;
    xcb_configure_window(conn, top, XCB_CONFIG_WINDOW_STACK_MODE, &above);
    xcb_generic_error_t *err = xcb_request_check(conn,
        xcb_set_input_focus_checked(conn, XCB_INPUT_FOCUS_PARENT, (uint32_t)hwnd, XCB_CURRENT_TIME));
    int focused = err == NULL;
    free(err);
    return focused;
}

int ClientToScreen(intptr_t hwnd, POINT *point) {
    xcb_get_geometry_reply_t *g = geometry(hwnd);
    if (!g) return 0;
    xcb_translate_coordinates_reply_t *t = xcb_translate_coordinates_reply(conn,
        xcb_translate_coordinates(conn, (xcb_window_t)hwnd, g->root, point->x, point->y), NULL);
    free(g);
    if (!t) return 0;
    point->x = t->dst_x;
    point->y = t->dst_y;
    free(t);
    return 1;
}

intptr_t GetClientRect(intptr_t hwnd, RECT *rect) {
    xcb_get_geometry_reply_t *g = geometry(hwnd);
    if (!g) return 0;
    rect->left = rect->top = 0;
    rect->right = g->width;
    rect->bottom = g->height;
    free(g);
    return 1;
}

int IsWindowVisible(intptr_t hwnd) {
    if (hwnd <= 0 || hwnd > UINT32_MAX) return 0;
    connect_once();
    xcb_get_window_attributes_reply_t *a = xcb_get_window_attributes_reply(conn,
        xcb_get_window_attributes(conn, (xcb_window_t)hwnd), NULL);
    int visible = a && a->map_state == XCB_MAP_STATE_VIEWABLE;
    free(a);
    return visible;
}
