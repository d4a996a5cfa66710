/*
 * Looks up numbered UI strings in one of two resource classes chosen by the current culture,
 * through a singleton that is created on first use and can be replaced through the Instance
 * setter.
 */
using System;
using System.Globalization;
using System.Reflection;
using System.Resources;
using System.Runtime.CompilerServices;
using System.Windows;
using SetupHelper.Strings;

namespace SetupHelper
{
    public class ResxManager
    {
        private static ResxManager _instance = null;

        private ResxManager()
        {
        }

        public static ResxManager Instance
        {
            get
            {
                if (_instance == null)
                {
                    _instance = new ResxManager();
                }
                return _instance;
            }
            set
            {
                _instance = value;
            }
        }


        /// <summary>
        /// The key is "String" plus the number, so 14 gives String14. English is used only when
        /// CurrentCulture is exactly en-US, otherwise Hungarian; any failure, including a missing
        /// key, returns the number as text.
        /// </summary>
        public string GetString(int iRes)
        {
            try
            {
                String sKeyName = string.Format("String{0}", iRes.ToString());
                if (CultureInfo.CurrentCulture.Name == "en-US")
                {
                    return GetString<Strings_en_US>(sKeyName);
                }
                else
                {
                    return GetString<Strings_hu_HU>(sKeyName);
                }

            }
            catch (Exception ex)
            {
                return iRes.ToString();
            }

        }

        private string GetString<T>(string key)
        {

            // Reads a static non-public property of that name through reflection.
            return (string)typeof(T).GetProperty(key, BindingFlags.Static | BindingFlags.NonPublic).GetValue(null, null);



        }


    }



}
