/* Stand-in for the Windows user32 call EnumDisplaySettings, for Mono on X11: mode -1
   (ENUM_CURRENT_SETTINGS) gives the X display's current size, modes 0 on its RandR sizes. */
#include <X11/Xlib.h>
#include <X11/extensions/Xrandr.h>

typedef struct { /* DEVMODEA as far as dmDisplayFrequency */
    char dmDeviceName[32];
    short dmSpecVersion, dmDriverVersion, dmSize, dmDriverExtra;
    int dmFields, dmPositionX, dmPositionY, dmDisplayOrientation, dmDisplayFixedOutput;
    short dmColor, dmDuplex, dmYResolution, dmTTOption, dmCollate;
    char dmFormName[32];
    short dmLogPixels;
    int dmBitsPerPel, dmPelsWidth, dmPelsHeight, dmDisplayFlags, dmDisplayFrequency;
} DEVMODEA;

int EnumDisplaySettingsA(const char *device, int mode, DEVMODEA *devmode)
{
    Display *display = XOpenDisplay(NULL);
    int screen, count = 0, found = 0;
    XRRScreenSize *sizes;

    if (!display)
        return 0;
    screen = DefaultScreen(display);
    sizes = XRRSizes(display, screen, &count);
    if (mode == -1 || (mode >= 0 && mode < count)) {
        devmode->dmPelsWidth = mode == -1 ? DisplayWidth(display, screen) : sizes[mode].width;
        devmode->dmPelsHeight = mode == -1 ? DisplayHeight(display, screen) : sizes[mode].height;
        devmode->dmBitsPerPel = DefaultDepth(display, screen);
        found = 1;
    }
    XCloseDisplay(display);
    return found;
}
