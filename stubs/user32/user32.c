/*
 * Stands in for the Windows user32 DestroyIcon call, which Mono on Linux does not have. Built as
 * libuser32.so beside the program, where Mono finds DllImport("user32"). Under Mono an icon handle
 * from Bitmap.GetHicon is a copy of the bitmap made by libgdiplus, so destroying the icon disposes
 * that image. Returns nonzero on success, as on Windows.
 */
#include <dlfcn.h>

int DestroyIcon(void *hIcon)
{
    static int (*dispose_image)(void *);
    if (!dispose_image) {
        void *gdiplus = dlopen("libgdiplus.so.0", RTLD_LAZY);
        if (gdiplus) dispose_image = (int (*)(void *))dlsym(gdiplus, "GdipDisposeImage");
    }
    return hIcon && dispose_image && dispose_image(hIcon) == 0;
}
