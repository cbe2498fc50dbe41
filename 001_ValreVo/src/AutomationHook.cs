using Microsoft.Win32;
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using ValreVo;

namespace ValreVo
{
	/// <summary>
	/// This class provides an entry point for the API through COM tools
	/// </summary>
	[Guid("F111DC3A-F2BE-457a-96EB-9D86C7A2DDD0")]
	[ComDefaultInterface(typeof(IAutomationHook))]
	[ComVisible(true)]
	[Description("Renvonix Design automation hook")]
	public class AutomationHook : MarshalByRefObject, IAutomationHook
	{
		private object root;

		/// <summary>
		/// Constructor for an instance.
		/// </summary>
		public AutomationHook()
		{
			this.createRenvonixRoot();
		}

		/// <summary>
		/// The Root property exposed for modules that subclass the AutomationHook class
		/// </summary>
		public object Root
		{
			get
			{
				return this.root;
			}
		}

		/// <summary>
		/// COM ability to connect to Renvonix.  Same parameters as our other APIs.
		/// </summary>
		/// <param name="serverURL"></param>
		/// <param name="loginID"></param>
		/// <param name="passwd"></param>
		/// <param name="disableSecureMode"></param>
		/// <param name="unused"></param>
		public void Initialize(string serverURL, string loginID, string passwd, bool disableSecureMode, int unused)
		{
			try
			{
				// Add a resolve event handler so that we can load the dlls via path, since the dlls are not in the 
				// GAC or in the same directory as the one launching this code.
				AppDomain.CurrentDomain.AssemblyResolve += new ResolveEventHandler(LoadFromRenvonixPath);

				// call Initialize on the root, passing on the secure mode setting
				this.root.GetType().GetMethod("Initialize", new Type[] { typeof(string), typeof(string), typeof(string), typeof(bool), typeof(int) }).Invoke(this.root, new object[] { null, null, null, disableSecureMode, unused });
			}
			catch (Exception e)
			{
				// I'm not sure how this code is getting called, but in a release build, an exception
				// is being delivered as a generic exception that wraps the actual ApplicationException
				// we need to deliver for our macro programs to understand.
				if ((e is TargetInvocationException) && (((TargetInvocationException)e).InnerException is System.Runtime.InteropServices.COMException))
				{
					throw ((TargetInvocationException)(e)).InnerException;
				}
				else
				{
					throw new Exception(e.Message);
				}
			}

		}

		static private Assembly LoadFromRenvonixPath(object sender, ResolveEventArgs args)
		{
			string renvonixApiPath = AutomationHook.getApiPath();
			if (renvonixApiPath != null)
			{
				String targetDllPath = Path.Combine(Path.GetDirectoryName(renvonixApiPath), new AssemblyName(args.Name).Name + ".dll");

				if (File.Exists(targetDllPath))
				{
					return Assembly.LoadFrom(targetDllPath);
				}
			}

			return null;

		}

		public void InitializeDebug(string serverURL, string loginID, string passwd, bool disableSecureMode, int unused)
		{
			throw new Exception("The method or operation is not implemented.");
		}

		public override object InitializeLifetimeService()
		{
			//This object needs to exist for the life of the host application.
			return null;
		}
		public void InitializeService()
		{
			try
			{
				this.root.GetType().GetMethod("InitializeService").Invoke(this.root, null);
			}
			catch (Exception e)
			{
				// I'm not sure how this code is getting called, but in a release build, an exception
				// is being delivered as a generic exception that wraps the actual ApplicationException
				// we need to deliver for our macro programs to understand.
				if ((e is TargetInvocationException) && (((TargetInvocationException)e).InnerException is System.Runtime.InteropServices.COMException))
				{
					throw ((TargetInvocationException)(e)).InnerException;
				}
				else
				{
					throw new Exception(e.Message);
				}
			}
		}


		#region Private internal utilities

		/// <summary>
		/// Create the root of the Renvonix API so we can call its Initialize method.
		/// </summary>
		private void createRenvonixRoot()
		{
			try
			{
				// our core Renvonix API interop library
				string renvonixApiPath = AutomationHook.getApiPath();
				if (renvonixApiPath != null)
				{
					Assembly renvonixApiAssembly = Assembly.LoadFrom(renvonixApiPath);

					// our composite application (doesn't need singleton reference since the initialization action is handled there)
					Type typeRenvonixRoot = renvonixApiAssembly.GetType("com.renvonix.automation.RenvonixRoot");

					// all we need is the root and our saved reference to the ALx origin
					ConstructorInfo renvonixRootConstructor = typeRenvonixRoot.GetConstructor(new Type[] { typeof(object) });

					// create a new instance of the RenvonixRoot object with this hook as a parameter
					this.root = renvonixRootConstructor.Invoke(new object[] { this });

				}
			}
			catch (Exception e)
			{
				throw e;
			}
		}


		/// <summary>
		/// Get the location of the renvonix-api dll from the installed versions listed in the registry,
		/// preferring the one that matches the version of this DLL.
		/// </summary>
		/// <returns>the path/file to the renvonix-api.dll or null (in cases of early macro code &lt;=10.1.11 that don't handle the null returns)</returns>
		static private string getApiPath()
		{
			string pathToApiDll = null;

			try
			{
				int[] versionNumber = AutomationHook.parseVersionString(getAssemblyFileVersion());
				// shouldn't happen, just kind of Exit_Failure code on the parse
				if (versionNumber.Length != 4)
				{
					return null;
				}

				RegistryKey versionKeys = Registry.LocalMachine.OpenSubKey("Software\\Renvonix, Inc.\\Renvonix Design");
				string selectedVersion = null;
				foreach (string version in versionKeys.GetSubKeyNames())
				{
					int[] parts = AutomationHook.parseVersionString(version);
					if (parts.Length == 4)
					{
						if ((versionNumber[0] == parts[0]) && (versionNumber[1] == parts[1]) && (versionNumber[2] == parts[2]) && (versionNumber[3] == parts[3]))
						{
							selectedVersion = version;
							break;
						}
						else if (selectedVersion == null)
						{
							selectedVersion = version;      // just to have something selected
						}
					}
				}

				// if we didn't find anything, give the Hail Mary_failure code
				if (selectedVersion == null)
				{
					return null;
				}
				pathToApiDll = (string)versionKeys.OpenSubKey(selectedVersion).GetValue("HomeDirectory") + "Program\\renvonix-api.dll";
			}
			catch (Exception exc)
			{
				throw exc;
			}

			return pathToApiDll;
		}

		/// <summary>
		/// Get where the renvonix-api dll TEST target is.  The idea is that developers can compile/test this DLL code without
		/// a version installed (only dev versions work from the dev machine!).
		/// </summary>
		/// <returns></returns>
		static private string getDevelopmentPath()
		{
			string buildBasePath = "";
			try
			{
				buildBasePath = Environment.GetEnvironmentVariable("RENVONIX_DEV_CURRENT");
			}
			catch (Exception ex2)
			{
				System.Console.WriteLine(ex2.Message);
			}

			// Make a last ditch attempt to find the path we want, in case our evnironment variable didn't get set.
			if (buildBasePath == null)
			{
				buildBasePath = "c:\\dev\\projects\\current";
			}

			// strip any trailing slash
			if (buildBasePath.EndsWith("\\")) { buildBasePath = buildBasePath.Substring(0, buildBasePath.Length - 1); }

			return buildBasePath;
		}

		/// <summary>
		/// Get a version identifier for this compiled DLL
		/// </summary>
		/// <returns>4 digit version identifier as a string</returns>
		public static string getAssemblyFileVersion()
		{
			FileVersionInfo fileVersion = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location);
			return fileVersion.FileVersion;
		}

		/// <summary>
		/// Break up a version number string on the "." and return an array of numbers that should all parse
		/// </summary>
		/// <param name="versionNumber"></param>
		/// <returns></returns>
		public static int[] parseVersionString(string versionNumber)
		{
			int[] result = new int[4];
			string[] parts = versionNumber.Split('.');
			if (parts.Length != 4)
			{
				return new int[0];
			}

			// parse each number and return an empty array if any of them isn't parsable
			int partCount = 0;
			foreach (string aPart in parts)
			{
				try
				{
					result[partCount++] = System.Int32.Parse(aPart);
				}
				catch (Exception)
				{
					return new int[0];
				}
			}

			return result;
		}
		#endregion

	}
}
