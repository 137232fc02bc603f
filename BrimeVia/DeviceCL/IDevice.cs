namespace DeviceCL
{
    /// <summary>
    /// A card capture device, loaded by file name from the CaptureDevices folder.
    /// </summary>
    public interface IDevice
    {
        string DeviceID();
        string DeviceName();
        /// <summary>0 = data captured, 1 = cancelled.</summary>
        int CaptureData();
        /// <summary>The raw track data of the last capture.</summary>
        string Data();
        string MaskedCardNumber();
        /// <summary>YYMM.</summary>
        string ExpirationDate();
    }
}
