/*
 * Handler signatures for reporting a chosen capture device and two settings flags.
 */
using DeviceCL;

namespace BrimeVia.Forms
{
    public delegate void d_CaptureDeviceSetEventHandler(IDevice device);
    public delegate void d_ShowCaptureDeviceSetEventHandler(bool show);
    public delegate void d_SettingsSetByUserEventHandler(bool settingsSet);
}
