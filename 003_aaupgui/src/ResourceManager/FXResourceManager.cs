/*
 * Loads WPF content and localized resources out of assemblies, picking the assembly from whatever
 * object, type or assembly the caller passes. Loose files such as images, cursors and raw bytes
 * come from the assembly's compiled ".g" resource container. XAML-backed objects are loaded
 * through component pack URIs. Strings, exception messages and typed objects come from the
 * StringsTable, ExceptionsTable and ImagesTable resource sets. Each ResourceManager is created
 * once per base name and kept in a dictionary guarded by a lock, and external dictionaries are
 * read as loose XAML next to the application, with a culture-specific file tried first.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Resources;
using System.Threading;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Markup;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using System.Windows.Media.Media3D;
using System.Windows.Resources;
using System.Windows.Threading;

namespace aaup_gui.ResourceManager
{
    public class FXResourceManager : IResourceManager
    {
        /// <summary>
        /// Keyed by resource base name, for example "Foo.g" or "Foo.StringsTable"; both manager
        /// factories share it and only touch it under a lock on it. It lives as long as this
        /// instance, so separate instances each build their own managers.
        /// </summary>
        private readonly Dictionary<string, System.Resources.ResourceManager> cache = new Dictionary<string, System.Resources.ResourceManager>();

        /// <summary>
        /// An Assembly is used as is, a Type yields its declaring assembly, and any other object
        /// yields the assembly of its runtime type; a null argument throws in the last branch.
        /// </summary>
        private static Assembly GetAssembly(object o)
        {
            Assembly assembly;
            if (o is Assembly)
            {
                assembly = o as Assembly;
            }
            else if (o is Type)
            {
                assembly = (o as Type).Assembly;
            }
            else
            {
                assembly = o.GetType().Assembly;
            }
            return assembly;
        }

        public string GetComponentName(object o)
        {
            Assembly assembly = GetAssembly(o);
            // Assembly.ToString gives the full display name, which LoadObject uses as the
            // component part of a pack URI.
            return assembly.ToString();
        }

        public System.Resources.ResourceManager GetFileResourceManager(object o)
        {
            Assembly assembly = GetAssembly(o);
            // WPF compiles loose resources into a container named after the assembly plus ".g";
            // for a module "Foo.dll" the suffix is dropped case-insensitively and the base name
            // becomes "Foo.g".
            string name = assembly.ManifestModule.Name;
            if (name.EndsWith(".DLL", true, CultureInfo.InvariantCulture))
            {
                name = name.Substring(0, name.Length - 4);
            }
            name = name + ".g";
			// Lookup and insertion happen under one lock, so two threads asking for the same base
			// name share a single manager.
			lock (this.cache)
			{
				System.Resources.ResourceManager manager = null;
				if (this.cache.ContainsKey(name))
				{
					manager = this.cache[name];
				}
				if (manager == null)
				{
					manager = new System.Resources.ResourceManager(name, assembly)
					{
						IgnoreCase = true
					};
					this.cache[name] = manager;
				}
				return manager;
			}
		}

		public System.Resources.ResourceManager GetResourceManager<T>(Assembly resourceAssembly)
		{
			string baseName;
			string assemblyName = resourceAssembly.GetName().Name;
			// The type argument only selects a table named after the assembly's simple name:
			// Exception gives "<name>.ExceptionsTable", string gives "<name>.StringsTable", Image
			// gives "<name>.ImagesTable", and any other type throws before the cache is touched.
			if (typeof(T) == typeof(Exception))
			{
				baseName = string.Format("{0}.ExceptionsTable", assemblyName);
			}
			else if (typeof(T) == typeof(string))
			{
				baseName = string.Format("{0}.StringsTable", assemblyName);
			}
			else
			{
				if (typeof(T) != typeof(Image))
				{
					throw new NotSupportedException("Only Exceptions, Strings, Images and Icons are supported.");
				}
				baseName = string.Format("{0}.ImagesTable", assemblyName);
			}
			lock (this.cache)
			{
				System.Resources.ResourceManager manager = null;
				if (this.cache.ContainsKey(baseName))
				{
					manager = this.cache[baseName];
				}
				if (manager == null)
				{
					// Unlike the file manager, keys here are matched case-sensitively.
					manager = new System.Resources.ResourceManager(baseName, resourceAssembly);
					this.cache[baseName] = manager;
				}
				return manager;
			}
		}

		private object LoadObject(object o, string name)
		{
			string componentName = this.GetComponentName(o);
			// Lowercasing and forward slashes match how WPF stores resource paths, so
			// "Controls\FXMessageWindow.xaml" becomes "controls/fxmessagewindow.xaml".
			name = name.ToLower(CultureInfo.InvariantCulture);
			name = name.Replace(@"\", "/");
			// Any extension is replaced, so "images\logo" and "images\logo.baml" both load
			// "images/logo.xaml"; LoadComponent returns the root object of that XAML, which
			// callers cast to the type they expect.
			Uri uriResource = new Uri(componentName + ";component/" + Path.ChangeExtension(name, ".xaml"), UriKind.RelativeOrAbsolute);
			return Application.LoadComponent(uriResource);
		}

		public ImageSource GetImageSourceCore(object o, string name)
		{
			System.Resources.ResourceManager fileResourceManager = this.GetFileResourceManager(o);
			name = name.ToLower(CultureInfo.InvariantCulture);
			name = name.Replace(@"\", "/");
			BitmapImage image = null;
			try
			{
				// An unknown key gives a null stream, and null is returned without building an
				// image.
				Stream stream = (Stream)fileResourceManager.GetObject(name);
				if (stream != null)
				{
					image = new BitmapImage();
					image.BeginInit();
					image.StreamSource = stream;
					image.EndInit();
					// Freezing makes the bitmap read-only so it can be shared and used from other
					// threads.
					image.Freeze();
				}
				return image;
			}
			catch
			{
				// Any failure, such as a wrong cast, a missing container or undecodable image
				// data, yields null instead of an exception.
				return null;
			}
		}

		public byte[] GetByteArray(object o, string key)
		{
			key = key.ToLower(CultureInfo.InvariantCulture);
			key = key.Replace(@"\", "/");
			System.Resources.ResourceManager fileResourceManager = this.GetFileResourceManager(o);
			// Passes the current UI culture explicitly and, unlike GetImageSourceCore, lets
			// resource manager exceptions propagate.
			Stream stream = (Stream)fileResourceManager.GetObject(key, Thread.CurrentThread.CurrentUICulture);
			if (stream != null)
			{
				byte[] buffer = new byte[stream.Length];
				stream.Read(buffer, 0, buffer.Length);
				return buffer;
			}
			return null;
		}

		public Cursor GetCursor(object o, string key)
		{
			key = key.ToLower(CultureInfo.InvariantCulture);
			key = key.Replace(@"\", "/");
			System.Resources.ResourceManager fileResourceManager = this.GetFileResourceManager(o);
			Stream stream = (Stream)fileResourceManager.GetObject(key, Thread.CurrentThread.CurrentUICulture);
			if (stream == null)
			{
				return null;
			}
			return new Cursor(stream);
		}

		public DataTemplate GetDataTemplate(object o, string name)
		{
			ResourceDictionary dictionary = (ResourceDictionary)this.LoadObject(o, name);
			// The root must be a ResourceDictionary or the cast throws; a missing "root" key gives
			// null.
			return (DataTemplate)dictionary["root"];
		}

		public DrawingImage GetDrawingImage(object o, string name)
		{
			return (DrawingImage)this.LoadObject(o, name);
		}

		public FrameworkElement GetElement(object o, string name)
		{
			return (FrameworkElement)this.LoadObject(o, name);
		}

		public ImageSource GetImageSource(object o, string name)
		{
			return this.GetImageSourceCore(o, name);
		}

		public Image GetImage(object o, string name)
		{
			ImageSource source = this.GetImageSourceCore(o, name);
			if (source == null)
			{
				return null;
			}
			// Each call wraps the shared frozen source in a new Image element.
			return new Image
			{
				Source = source
			};
		}

        public Model3DGroup GetModel3DGroup(object o, string name)
		{
			return (Model3DGroup)this.LoadObject(o, name);
		}

		public ResourceDictionary GetResourceDictionary(object o, string name)
		{
			// A FrameworkElement root supplies its Resources; any other root type gives null.
			object root = this.LoadObject(o, name);
			ResourceDictionary dictionary = root as ResourceDictionary;
			if (dictionary != null)
			{
				return dictionary;
			}
			FrameworkElement element = root as FrameworkElement;
			if (element != null)
			{
				return element.Resources;
			}
			return null;
		}

        public System.Windows.Style GetStyle(object o, string name)
		{
			Control control = (Control)this.LoadObject(o, name);
            // The root must be a Control or the cast throws; a Tag that is not a Style gives null.
            return control.Tag as System.Windows.Style;
		}

		public string GetString(object o, string key)
		{
			// A missing key and an empty value both come back as an empty string, never null; a
			// missing StringsTable still throws from the resource manager.
			string value = this.GetResourceManager<string>(GetAssembly(o)).GetString(key);
			if (!string.IsNullOrEmpty(value))
			{
				return value;
			}
			return string.Empty;
		}

		public string GetExceptionMessage(object o, string key)
		{
			string value = this.GetResourceManager<Exception>(GetAssembly(o)).GetString(key);
			if (!string.IsNullOrEmpty(value))
			{
				return value;
			}
			return string.Empty;
		}

		public string GetString(object o, string key, CultureInfo info)
		{
			// Looks the key up for the given culture instead of the current UI culture.
			string value = this.GetResourceManager<string>(GetAssembly(o)).GetString(key, info);
			if (!string.IsNullOrEmpty(value))
			{
				return value;
			}
			return string.Empty;
		}

		public T Get<T>(object o, string key) where T : class
		{
			// Typed objects always come from the ImagesTable, whatever T is; T only drives the
			// type check below.
			System.Resources.ResourceManager manager = this.GetResourceManager<Image>(GetAssembly(o));
			object resource;
			try
			{
				resource = manager.GetObject(key);
			}
			catch (MissingManifestResourceException)
			{
				// A missing ImagesTable is treated like a missing key and returns null.
				return default(T);
			}
			if (resource == null)
			{
				return default(T);
			}
			if (!(resource is T))
			{
				// A key that exists but holds another type is an error, unlike a missing key.
				throw new ArgumentException("Expected resource with key " + key + " was not of type " + typeof(T).FullName);
			}
			return (T)resource;
		}

		public ResourceDictionary GetExternalResourceDictionary(string xamlFilename, CultureInfo culture)
		{
			string cultureSuffix = string.Empty;
			if (culture != null)
			{
				cultureSuffix = "." + culture.Name;
			}
			if (Path.HasExtension(xamlFilename))
			{
				string extension = Path.GetExtension(xamlFilename);
				xamlFilename = xamlFilename.Remove(xamlFilename.Length - extension.Length);
			}
			try
			{
				string uriString = string.Format("pack://siteoforigin:,,,/{0}{1}.xaml", xamlFilename, cultureSuffix);
				Uri requestUri = new Uri(uriString, UriKind.Absolute);
				XamlReader reader = new XamlReader();
				StreamResourceInfo remoteStream = Application.GetRemoteStream(requestUri);
				if (remoteStream != null)
				{
					// A root that is not a ResourceDictionary gives null.
					return (reader.LoadAsync(remoteStream.Stream) as ResourceDictionary);
				}
			}
			catch
			{
				// Any failure with a culture retries once without one, loading "Dark.xaml";
				// without a culture the exception is rethrown.
				if (culture != null)
				{
					return this.GetExternalResourceDictionary(xamlFilename, null);
				}
				throw;
			}
			return null;
		}

		public ResourceDictionary GetExternalResourceDictionary(string xamlFilename)
		{
			return this.GetExternalResourceDictionary(xamlFilename, null);
		}
    }
}
