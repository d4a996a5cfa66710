// Stand-in for WPFLocalizeExtension.Extensions.LocExtension: resolves a key "<assembly>:<dictionary>:<key>" from the
// named assembly's <dictionary> resources (e.g. Cimiratkitolto.Gui.Strings.resources in Cimiratkitolto.exe) for a culture.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Resources;
using WPFLocalizeExtension.Engine;

namespace WPFLocalizeExtension.Extensions
{
    /// <summary>
    /// Splits a key on colons into assembly, dictionary and key, and reads the value from that
    /// assembly's resources through a ResourceManager cached per assembly and dictionary. Unlike
    /// the library's LocExtension, a XAML markup extension that goes through a localization
    /// provider and updates its targets when the culture changes, this one is a plain class that
    /// resolves values only when called.
    /// </summary>
    public class LocExtension
    {
        private static readonly Dictionary<string, ResourceManager> _resourceManagers = new Dictionary<string, ResourceManager>();

        private readonly string _assemblyName;
        private readonly string _dictionary;
        private readonly string _key;

        public LocExtension(string key)
        {
            var parts = (key ?? string.Empty).Split(':');
            _key = parts[parts.Length - 1];
            _dictionary = parts.Length > 1 ? parts[parts.Length - 2] : "Strings";
            _assemblyName = parts.Length > 2 ? parts[0] : Assembly.GetEntryAssembly()?.GetName().Name;
        }

        public bool ResolveLocalizedValue<T>(out T resolvedValue)
        {
            return ResolveLocalizedValue(out resolvedValue, LocalizeDictionary.Instance.Culture);
        }

        /// <summary>False, with the default value, when the assembly, the dictionary or the key is not found.</summary>
        public bool ResolveLocalizedValue<T>(out T resolvedValue, CultureInfo targetCulture)
        {
            resolvedValue = default(T);
            var resourceManager = GetResourceManager(_assemblyName, _dictionary);
            var value = resourceManager == null ? null : resourceManager.GetObject(_key, targetCulture ?? CultureInfo.CurrentUICulture);
            if (!(value is T))
            {
                return false;
            }
            resolvedValue = (T)value;
            return true;
        }

        private static ResourceManager GetResourceManager(string assemblyName, string dictionary)
        {
            var cacheKey = assemblyName + ":" + dictionary;
            lock (_resourceManagers)
            {
                ResourceManager resourceManager;
                if (!_resourceManagers.TryGetValue(cacheKey, out resourceManager))
                {
                    var assembly = FindAssembly(assemblyName);
                    var resourceName = assembly?.GetManifestResourceNames()
                        .FirstOrDefault(n => n.EndsWith("." + dictionary + ".resources", StringComparison.OrdinalIgnoreCase));
                    if (resourceName != null)
                    {
                        resourceManager = new ResourceManager(resourceName.Substring(0, resourceName.Length - ".resources".Length), assembly);
                    }
                    _resourceManagers[cacheKey] = resourceManager;
                }
                return resourceManager;
            }
        }

        private static Assembly FindAssembly(string assemblyName)
        {
            var assembly = AppDomain.CurrentDomain.GetAssemblies()
                .FirstOrDefault(a => string.Equals(a.GetName().Name, assemblyName, StringComparison.OrdinalIgnoreCase));
            if (assembly != null || string.IsNullOrEmpty(assemblyName))
            {
                return assembly;
            }
            try
            {
                return Assembly.Load(assemblyName);
            }
            catch (Exception)
            {
                return null;
            }
        }
    }
}
