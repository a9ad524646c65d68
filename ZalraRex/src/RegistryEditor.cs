/*
 * Reads and writes named values under subkeys of HKEY_LOCAL_MACHINE, as DWord integers or strings.
 * Every access goes through GetKey, which creates the subkey when it is absent, so even a read
 * creates the path. A read that finds no value stores the supplied default and returns it.
 * Failures surface as TraceException, naming the key and the underlying message.
 */
using System;
using System.Windows.Forms;
using Microsoft.Win32;

namespace ZalraRex
{
    public class RegistryEditor
    {
        public static void WriteKey(string path, string key, int value)
        {
            try
            {
                //write value to HKLM
                RegistryKey lclKey = GetKey(path);

                lclKey.SetValue(key, value, RegistryValueKind.DWord);
            }
            catch (Exception e)
            {
                throw new TraceException(typeof(RegistryEditor), "System", "Error writing registry key: " + key + ".  Details: " + e.Message);
            }
        }

        public static void WriteKey(string path, string key, string value)
        {
            try
            {
                //write value to HKLM
                RegistryKey lclKey = GetKey(path);

                lclKey.SetValue(key, value, RegistryValueKind.String);
            }
            catch (Exception e)
            {
                throw new TraceException(typeof(RegistryEditor), "System", "Error writing registry key: " + key + ".  Details: " + e.Message);
            }
        }

        /// <summary>
        /// For a missing value, e.g. defaultValue 30, the default is written, read back and
        /// assigned, so value becomes 30 and later reads find it stored. An existing value that
        /// Convert.ToInt32 cannot turn into an int throws a TraceException.
        /// </summary>
        public static void ReadKey(string path, string key, ref int value, int defaultValue)
        {
            object lclObj = GetKey(path).GetValue(key);
            if (lclObj == null)
            {
                GetKey(path).SetValue(key, defaultValue);
                lclObj = GetKey(path).GetValue(key);
            }
            try
            {
                value = Convert.ToInt32(lclObj);
            }
            catch (Exception e)
            {
                throw new TraceException(typeof(RegistryEditor), "System", "Error reading registry key: " + key + ".  Details: " + e.Message);
            }
        }

        public static void ReadKey(string path, string key, ref string value, string defaultValue)
        {
            object lclObj = GetKey(path).GetValue(key);
            if (lclObj == null)
            {
                GetKey(path).SetValue(key, defaultValue);
                lclObj = GetKey(path).GetValue(key);
            }

            // Still null here means the default write did not yield a readable value.
            if (lclObj != null)
            {
                value = lclObj.ToString();
            }
            else
            {
                throw new TraceException(typeof(RegistryEditor), "System", "Error reading registry key: " + key);
            }
        }

        /// <summary>
        /// Opens the subkey with read-write access through CreateSubKey, creating it if needed; the
        /// HKLM root handle is closed before the subkey is returned to the caller.
        /// </summary>
        private static RegistryKey GetKey(string key)
        {
            RegistryKey lclRoot = Microsoft.Win32.Registry.LocalMachine;
            RegistryKey lclKey = null;

            try
            {
                //write the key if it doesn't exist
                 lclKey = lclRoot.CreateSubKey(key, RegistryKeyPermissionCheck.ReadWriteSubTree);
            }
            catch (Exception e)
            {
                throw new TraceException(typeof(RegistryEditor), "System", "Error reading registry key: " + e.Message);
            }

            lclRoot.Close();

            return lclKey;
        }
    }
}
