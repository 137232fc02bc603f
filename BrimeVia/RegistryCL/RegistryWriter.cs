/*
 * Creates keys and string values under the local machine hive. Both methods open or create the
 * whole parent path first, so missing parents are made on the way.
 */
using Microsoft.Win32;

namespace RegistryCL
{
    public enum KEY_BASE { HKLM }

    /// <summary>
    /// Writes keys and values to the registry; failures throw to the caller.
    /// </summary>
    public class RegistryWriter
    {
        public void WriteSubKey(KEY_BASE keyBase, string parentKey, string subKeyName)
        {
            // CreateSubKey returns the existing key when it is already there, so repeated calls
            // are harmless.
            using (RegistryKey key = Open(keyBase).CreateSubKey(parentKey))
            {
                key.CreateSubKey(subKeyName).Close();
            }
        }

        public void WriteValueName(KEY_BASE keyBase, string key, string valueName, string value)
        {
            using (RegistryKey k = Open(keyBase).CreateSubKey(key))
            {
                // A string value is stored as REG_SZ and replaces any earlier data under the same
                // name.
                k.SetValue(valueName, value);
            }
        }

        /// <summary>
        /// The enum has only HKLM, so every call lands in the local machine hive.
        /// </summary>
        private static RegistryKey Open(KEY_BASE keyBase)
        {
            return Registry.LocalMachine;
        }
    }
}
