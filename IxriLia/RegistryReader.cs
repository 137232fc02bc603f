using System;
using Microsoft.Win32;

namespace IxriLia
{
    /// <summary>
    /// Registry reader class.
    /// </summary>
    class RegistryReader
    {
        public enum KEY_BASE
        {
            CLASSES_ROOT,
            CURRENT_USER,
            LOCAL_MACHINE,
            USERS,
            CURRENT_CONFIG
        }

        /// <summary>
        /// RegistryReader constructor.
        /// </summary>
        public RegistryReader()
        {
        }

        // read registry key & value
        /// <summary>
        /// Function reads the specified named value for the named key.
        /// </summary>
        /// <param name=" keyBase ">RegisterBase</param>
        /// <param name=" key ">The name of the registry key whose values need to be retrieved</param>
        /// <param name=" name ">The name of the value within the key to read</param>
        /// <returns>An object containing the value in the requested key/name</returns>
        public object ReadValueName(KEY_BASE keyBase, string key, string name)
        {
            RegistryKey basekey = null;
            object value = null;

            switch (keyBase)
            {
                case KEY_BASE.CLASSES_ROOT: basekey = Registry.ClassesRoot.OpenSubKey(key); break;
                case KEY_BASE.CURRENT_CONFIG: basekey = Registry.CurrentConfig.OpenSubKey(key); break;
                case KEY_BASE.CURRENT_USER: basekey = Registry.CurrentUser.OpenSubKey(key); break;
                case KEY_BASE.LOCAL_MACHINE: basekey = Registry.LocalMachine.OpenSubKey(key); break;
                case KEY_BASE.USERS: basekey = Registry.Users.OpenSubKey(key); break;
            }

            if (basekey == null)
            {
                throw new Exception("Could not read registry key.");
            }

            value = basekey.GetValue(name);
            basekey.Close();
            return (value);
        }

        /// <summary>
        /// Function reads the names of all the values in the specified registry key.
        /// </summary>
        /// <param name=" keyBase ">RegisterBase</param>
        /// <param name=" key ">The name of the registry key whose values need to be retrieved</param>
        /// <returns>An array of value names</returns>
        public string[] ReadValueNames(KEY_BASE keyBase, string key)
        {
            RegistryKey basekey = null;
            string[] names = null;

            switch (keyBase)
            {
                case KEY_BASE.CLASSES_ROOT: basekey = Registry.ClassesRoot.OpenSubKey(key); break;
                case KEY_BASE.CURRENT_CONFIG: basekey = Registry.CurrentConfig.OpenSubKey(key); break;
                case KEY_BASE.CURRENT_USER: basekey = Registry.CurrentUser.OpenSubKey(key); break;
                case KEY_BASE.LOCAL_MACHINE: basekey = Registry.LocalMachine.OpenSubKey(key); break;
                case KEY_BASE.USERS: basekey = Registry.Users.OpenSubKey(key); break;
            }

            if (basekey == null)
            {
                throw new Exception("Could not read registry key.");
            }

            names = basekey.GetValueNames();
            basekey.Close();
            return (names);
        }

        /// <summary>
        /// Function reads the names of all the sub keys in the specified registry key.
        /// </summary>
        /// <param name=" keyBase ">RegisterBase</param>
        /// <param name=" key ">The name of the registry key whose values need to be retrieved</param>
        /// <returns>An array of key names</returns>
        public string[] ReadSubKeyNames(KEY_BASE keyBase, string key)
        {
            RegistryKey basekey = null;
            string[] names = null;

            switch (keyBase)
            {
                case KEY_BASE.CLASSES_ROOT: basekey = Registry.ClassesRoot.OpenSubKey(key); break;
                case KEY_BASE.CURRENT_CONFIG: basekey = Registry.CurrentConfig.OpenSubKey(key); break;
                case KEY_BASE.CURRENT_USER: basekey = Registry.CurrentUser.OpenSubKey(key); break;
                case KEY_BASE.LOCAL_MACHINE: basekey = Registry.LocalMachine.OpenSubKey(key); break;
                case KEY_BASE.USERS: basekey = Registry.Users.OpenSubKey(key); break;
            }

            if (basekey == null)
            {
                throw new Exception("Could not read registry key.");
            }

            names = basekey.GetSubKeyNames();
            basekey.Close();
            return (names);
        }
    }
}
