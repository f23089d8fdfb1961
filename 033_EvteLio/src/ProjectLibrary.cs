/*
 * Sets up the oscilloscope tool's shared state and connects it to one device over a communication
 * server. InitECTLibraries runs first and creates the helper objects that the rest of the code
 * reads from static fields. SelectDevice is the main path. It opens or reuses the server
 * connection and loads the device's XML description. It then resolves every control variable and
 * oscilloscope channel into an address, size and type, storing them in MyOscilloscope. Failures
 * are added to OscilloscopeErrorList as OscilloscopeError values, and ShowErrors turns each one
 * into a message box. The remaining members are small conversion and About-box helpers.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Windows.Forms;
using ElneTix;
using DorroLio;
using CalneZa;
using EvteLio.Properties;
using ECTServer;
using Microsoft.VisualBasic;
using RemotableChartValueGetSetInterface;
using RemotableChartValueGetSetStartStop;
using RemoteDeviceManagementInterface;
using RemoteDeviceManagementStartStop;

namespace EvteLio
{
	/// <summary>
	/// Every member and field is static, so all forms share one connection, one selected device and
	/// one error list.
	/// </summary>
	public static class ProjectLibrary
	{
		/// <summary>
		/// Call once at startup before any other member. EvmeLorObj and
		/// MyRemotableInterface are used by SelectDevice, and the settings object is used when a
		/// device is stored.
		/// </summary>
		public static void InitECTLibraries(Assembly asm)
		{
			// EvmeLorObj has to exist before SelectDevice, which uses it for every device lookup.
			ProjectLibrary.EvmeLorObj = new DorroLio.EvmeLor();
			CommonModuleAC.Register_WM_ECTDN_x();
			ProjectLibrary.HookObj = new RemoteDeviceManagementStartStopClass();
			// InitRemoting fills MyRemotableInterface through the ref argument, and SelectDevice
			// later passes that interface to the device XML reader.
			ProjectLibrary.HookObj.InitRemoting(ref ProjectLibrary.MyRemotableInterface);
			ProjectLibrary.EvmeLorACObj = new DorroLio.EvmeLor();
			// GetAppTitle also sets MyVersion and AssemblyName as side effects, so those fields
			// are valid only after this line.
			LanguageAndUIStaticClass.AppTitle = ProjectLibrary.GetAppTitle(asm);
			// The settings are keyed to the name of the assembly that contains this code, not to
			// asm.
			SettingsStaticClass.ApplicationLevelSettingsObj = new ECTGPSettings(Environment.SpecialFolder.ApplicationData, Assembly.GetExecutingAssembly().GetName().Name);
		}

		/// <summary>
		/// Returns the title only when exactly one AssemblyTitleAttribute is present; with none it
		/// returns an empty string, but the version and name fields are still set.
		/// </summary>
		public static string GetAppTitle(Assembly asm)
		{
			string result = "";
			if (asm.GetCustomAttributes(typeof(AssemblyTitleAttribute), false).Length == 1)
			{
				result = ((AssemblyTitleAttribute)asm.GetCustomAttributes(typeof(AssemblyTitleAttribute), false)[0]).Title;
			}
			ProjectLibrary.MyVersion = asm.GetName().Version.ToString();
			ProjectLibrary.AssemblyName = asm.GetName().Name;
			return result;
		}

		/// <summary>
		/// Reuses the current server object while it reports a live connection, and replaces it
		/// when it doesn't; returns whether a connection exists afterwards.
		/// </summary>
		public static bool ApriComunicazione()
		{
			bool connected;
			if (ProjectLibrary.ectserver == null)
			{
				// The first connection uses the three-argument constructor, while a reconnect uses
				// the one-argument form.
				ProjectLibrary.ectserver = new ECT(false, false, true);
				connected = ProjectLibrary.ectserver.ConnectECServer(ProjectLibrary.EctIP(), "");
			}
			else
			{
				connected = ProjectLibrary.ectserver.IsConnectedToECServer(true);
				if (!connected)
				{
					ProjectLibrary.ectserver = new ECT(false);
					connected = ProjectLibrary.ectserver.ConnectECServer(ProjectLibrary.EctIP(), "");
				}
			}
			if (!connected)
			{
				// Nothing in this method clears the list, so a failure here is added after any
				// entries already present, and ShowErrors shows them all.
				ProjectLibrary.OscilloscopeErrorList.Add(ProjectLibrary.OscilloscopeError.UnableToConnectToCommunicationServer);
			}
			return connected;
		}

		/// <summary>
		/// Requires ectserver to be set, since it is dereferenced directly; clearing it means the
		/// next ApriComunicazione builds a fresh server object.
		/// </summary>
		public static void ChiudiComunicazione()
		{
			ProjectLibrary.ectserver.DisconnectECServer();
			ProjectLibrary.ectserver = null;
		}

		public static string EctIP()
		{
			string value = "127.0.0.1";
			// Reads the "IP" registry setting, which falls back to the literal default in the line
			// above when it is absent.
			value = Convert.ToString(RegistryUtilityModule.GetJalriRiaSettingRegistryValue(false, "IP", value));
			return value;
		}

		/// <summary>
		/// Returns Yes only when every step succeeds. Only a connection failure is shown to the
		/// user here; every later failure just adds to OscilloscopeErrorList or returns No
		/// silently, so the caller must call ShowErrors.
		/// </summary>
		public static MsgBoxResult SelectDevice(Form ownerform, string pureDeviceName)
		{
			// A new OscilloscopeClass is created on each call, so data from a previously selected
			// device is discarded even when this call fails.
			ProjectLibrary.MyOscilloscope = new OscilloscopeClass();
			if (!ProjectLibrary.ApriComunicazione())
			{
				ProjectLibrary.ShowErrors(ownerform);
				return MsgBoxResult.No;
			}
			int device_MainIndex = ProjectLibrary.EvmeLorObj.GetDevice_MainIndex(pureDeviceName);
			// An unknown device name returns No without recording any error.
			if (device_MainIndex < 0)
			{
				return MsgBoxResult.No;
			}
			string device_MainDevice_CompleteFormFullPath_FromUnknown = ProjectLibrary.EvmeLorObj.GetDevice_MainDevice_CompleteFormFullPath_FromUnknown(pureDeviceName);
			bool flag = false;
			bool flag2 = false;
			bool flag3 = false;
			bool flag4 = false;
			byte b = 0;
			byte b2 = 0;
			bool flag5 = false;
			bool flag6 = false;
			DataSet ds = null;
			// Fills ds with the device's XML description; the flag and byte ref arguments are not
			// read afterwards.
			if (!ProjectLibrary.EvmeLorObj.MyReadXML_device_MACRO(ownerform, ProjectLibrary.MyRemotableInterface, ProjectLibrary.MyAlterParameter, ref ds, device_MainDevice_CompleteFormFullPath_FromUnknown, ref flag2, 0, ref flag3, ref flag4, ref b, ref b2, true, ref flag, ref flag5, flag6))
			{
				ds = null;
				return MsgBoxResult.No;
			}
			string deviceBaseName = ProjectLibrary.EvmeLorObj.GetDevice_DeviceKeyWITHMultipleIDFromUnknown(pureDeviceName);
			// The full name is the file name of the device's form path without directory or
			// extension, for example "Dev1.xml" gives "Dev1".
			string deviceFullName = Path.GetFileNameWithoutExtension(ProjectLibrary.EvmeLorObj.GetDevice_MainDevice_CompleteFormFullPath_FromUnknown(pureDeviceName));
			string device_Description = ProjectLibrary.EvmeLorObj.GetDevice_Description(device_MainIndex);
			int device_ToEcu_App_EFI_Id = ProjectLibrary.EvmeLorObj.GetDevice_ToEcu_App_EFI_Id(device_MainIndex);
			long deviceNameTableIdent = 0L;
			// The table ident it returns is not used; the call serves as the check that the device
			// answers, and a false result is reported as a device communication error.
			if (!ProjectLibrary.ectserver.ReadStaticTableAddress(deviceFullName, ref deviceNameTableIdent))
			{
				ProjectLibrary.OscilloscopeErrorList.Add(ProjectLibrary.OscilloscopeError.UnableToCommunicateWithTheDevice);
				ds = null;
				return MsgBoxResult.No;
			}
			ProjectLibrary.MyOscilloscope.DeviceBaseName = deviceBaseName;
			ProjectLibrary.MyOscilloscope.DeviceFullName = deviceFullName;
			ProjectLibrary.MyOscilloscope.deviceDescription = device_Description;
			ProjectLibrary.MyOscilloscope.deviceEFIID = device_ToEcu_App_EFI_Id;
			// The channel table must be copied before GetDeviceTablesAddress runs, because that
			// method looks channels up in this copy.
			ProjectLibrary.MyOscilloscope.currentEctDeviceAllChannelTable = ds.Tables["Channels"].Copy();
			string scalingListXml = "";
			ProjectLibrary.ectserver.GetGainAndOffsetScalingListXML(ProjectLibrary.MyOscilloscope.DeviceFullName, ref scalingListXml);
			StringReader textReader = new StringReader(scalingListXml);
			// An empty scaling XML leaves the scaling table null rather than empty, so readers of
			// currentEctDeviceScalingTable must handle null.
			if (scalingListXml != "")
			{
				DataSet dataSet = new DataSet();
				dataSet.ReadXml(textReader);
				DataTable dataTable = dataSet.Tables["Scalings"];
				ProjectLibrary.MyOscilloscope.currentEctDeviceScalingTable = dataTable.DefaultView.ToTable();
			}
			else
			{
				ProjectLibrary.MyOscilloscope.currentEctDeviceScalingTable = null;
			}
			if (!ds.Tables.Contains("TabOscilloscope"))
			{
				ProjectLibrary.OscilloscopeErrorList.Add(ProjectLibrary.OscilloscopeError.TheOscilloscopeDatatableIsMissing);
				ds = null;
				return MsgBoxResult.No;
			}
			ProjectLibrary.MyOscilloscope.currentEctDeviceOscilloscopeTable = ds.Tables["TabOscilloscope"].Copy();
			if (!ProjectLibrary.GetDeviceTablesAddress())
			{
				ProjectLibrary.OscilloscopeErrorList.Add(ProjectLibrary.OscilloscopeError.TheOscilloscopeDatatableHasInvalidFormat);
				ds = null;
				return MsgBoxResult.No;
			}
			// Checked again on the source table so that a device with no oscilloscope channels
			// gets its own specific error rather than the generic channel-read error.
			if (ds.Tables["Channels"].Select("Oscilloscope = true").Length == 0)
			{
				ProjectLibrary.OscilloscopeErrorList.Add(ProjectLibrary.OscilloscopeError.ThereAreNoChannelsEnabledForTheOscilloscopeFunction);
				ds = null;
				return MsgBoxResult.No;
			}
			if (!ProjectLibrary.ReadOscilloscopeChannels())
			{
				ProjectLibrary.OscilloscopeErrorList.Add(ProjectLibrary.OscilloscopeError.UnableToObtainTheDataRelatingToTheChannelsEnabledForTheOscilloscopeFunction);
				ds = null;
				return MsgBoxResult.No;
			}
			// The device is stored in the registry and in the settings only after every check has
			// passed, so a failed selection leaves the stored device unchanged.
			ProjectLibrary.MyOscilloscope.DeviceIsCorrectAndCommunicationIsWorking = true;
			ProjectLibrary.EvmeLorObj.MemorizzaDeviceBaseInRegistro_WITHMultiDeviceId(deviceBaseName);
			ProjectLibrary.EvmeLorObj.MemorizzaDeviceCompletoInRegistro_WITHMultiDeviceId(deviceFullName);
			SettingsStaticClass.ApplicationLevelSettingsObj.SetSetting("OscilloscopeConfiguration", "DeviceBaseName", new JalroTec(deviceBaseName));
			SettingsStaticClass.ApplicationLevelSettingsObj.SetSetting("OscilloscopeConfiguration", "DeviceFullName", new JalroTec(deviceFullName));
			ds = null;
			return MsgBoxResult.Yes;
		}

		/// <summary>
		/// Resolves each named entry of the oscilloscope table into MyOscilloscope in a fixed order
		/// and stops at the first failure, leaving later fields untouched.
		/// </summary>
		private static bool GetDeviceTablesAddress()
		{
			if (!ProjectLibrary.ReadOscilloscopeChannelAttrOscilloscopeSearchValue("XA_StartStopAddress", ref ProjectLibrary.MyOscilloscope.XA_StartStopAddress))
			{
				return false;
			}
			if (!ProjectLibrary.ReadOscilloscopeChannelAttrOscilloscopeSearchValue("XA_TriggerChannelAddressAddress", ref ProjectLibrary.MyOscilloscope.XA_TriggerChannelAddressAddress))
			{
				return false;
			}
			if (!ProjectLibrary.ReadOscilloscopeChannelAttrOscilloscopeSearchValue("XA_TriggerChannelVariableTypeAddress", ref ProjectLibrary.MyOscilloscope.XA_TriggerChannelVariableTypeAddress))
			{
				return false;
			}
			if (!ProjectLibrary.ReadOscilloscopeChannelAttrOscilloscopeSearchValue("XA_TriggerTypeAddress", ref ProjectLibrary.MyOscilloscope.XA_TriggerTypeAddress))
			{
				return false;
			}
			if (!ProjectLibrary.ReadOscilloscopeChannelAttrOscilloscopeSearchValue("XA_TriggerChannelReferenceValueAddress", ref ProjectLibrary.MyOscilloscope.XA_TriggerChannelReferenceValueAddress))
			{
				return false;
			}
			if (!ProjectLibrary.ReadOscilloscopeChannelAttrOscilloscopeSearchValue("XA_PediodAddress", ref ProjectLibrary.MyOscilloscope.XA_PediodAddress))
			{
				return false;
			}
			if (!ProjectLibrary.ReadOscilloscopeChannelAttrOscilloscopeSearchValue("XA_PediodMultplierAddress", ref ProjectLibrary.MyOscilloscope.XA_PediodMultplierAddress))
			{
				return false;
			}
			// MaximumChannelCount is the one entry read as a plain integer; every other entry
			// names a channel whose attributes are then read from the server.
			if (!ProjectLibrary.ReadOscilloscopeSearchValue("MaximumChannelCount", out ProjectLibrary.MyOscilloscope.MaximumChannelCount))
			{
				return false;
			}
			if (!ProjectLibrary.ReadOscilloscopeChannelAttrOscilloscopeSearchValue("XA_ChannelCountAddress", ref ProjectLibrary.MyOscilloscope.XA_ChannelCountAddress))
			{
				return false;
			}
			if (!ProjectLibrary.ReadOscilloscopeChannelAttrOscilloscopeSearchValue("XA_ChannelAddressListAddress", ref ProjectLibrary.MyOscilloscope.XA_ChannelAddressListAddress))
			{
				return false;
			}
			if (!ProjectLibrary.ReadOscilloscopeChannelAttrOscilloscopeSearchValue("XA_DataBufferPercentageAddress", ref ProjectLibrary.MyOscilloscope.XA_DataBufferPercentageAddress))
			{
				return false;
			}
			if (!ProjectLibrary.ReadOscilloscopeChannelAttrOscilloscopeSearchValue("XA_AfterTriggerEventDataBufferPercentageAddress", ref ProjectLibrary.MyOscilloscope.XA_AfterTriggerEventDataBufferPercentageAddress))
			{
				return false;
			}
			if (!ProjectLibrary.ReadOscilloscopeChannelAttrOscilloscopeSearchValue("XA_RecordingStatusAddress", ref ProjectLibrary.MyOscilloscope.XA_RecordingStatusAddress))
			{
				return false;
			}
			if (!ProjectLibrary.ReadOscilloscopeChannelAttrOscilloscopeSearchValue("XA_DataAddress", ref ProjectLibrary.MyOscilloscope.XA_DataAddress))
			{
				return false;
			}
			if (!ProjectLibrary.ReadOscilloscopeChannelAttrOscilloscopeSearchValue("XA_RecordIndexAddress", ref ProjectLibrary.MyOscilloscope.XA_RecordIndexAddress))
			{
				return false;
			}
			if (!ProjectLibrary.ReadOscilloscopeChannelAttrOscilloscopeSearchValue("XA_RecordCountAddress", ref ProjectLibrary.MyOscilloscope.XA_RecordCountAddress))
			{
				return false;
			}
			return true;
		}

		/// <summary>
		/// Builds MyOscilloscope.OscilloscopeChannels from every channel row marked Oscilloscope =
		/// true. It returns false when there are none or when any attribute read fails.
		/// </summary>
		private static bool ReadOscilloscopeChannels()
		{
			bool result = false;
			DataRow[] channelRows = ProjectLibrary.MyOscilloscope.currentEctDeviceAllChannelTable.Select("Oscilloscope = true");
			if (channelRows.Length != 0)
			{
				result = true;
			}
			// The array is sized before the loop, so a failed read leaves the unfilled tail
			// entries as default structs.
			Array.Resize<ProjectLibrary.OscilloscopeChannel>(ref ProjectLibrary.MyOscilloscope.OscilloscopeChannels, channelRows.Length);
			int channelIndex = 0;
			foreach (DataRow dataRow in channelRows)
			{
				if (channelIndex >= ProjectLibrary.MyOscilloscope.OscilloscopeChannels.Length)
				{
					break;
				}
				ProjectLibrary.OscilloscopeChannel oscilloscopeChannel = default(ProjectLibrary.OscilloscopeChannel);
				if (ProjectLibrary.ectserver.DeviceIsElfOriented(ProjectLibrary.MyOscilloscope.DeviceFullName))
				{
					oscilloscopeChannel.name = Convert.ToString(dataRow["FactoryName"]);
				}
				else
				{
					// Devices that are not ELF-oriented address channels by table address with a
					// leading asterisk, for example TabAdr 12 gives "*12".
					oscilloscopeChannel.name = "*" + Convert.ToString(dataRow["TabAdr"]);
				}
				// Reads the column named VarNameL followed by the trimmed text of the selected
				// language, so each supported language needs a matching column.
				oscilloscopeChannel.displayName = Convert.ToString(dataRow["VarNameL" + LanguageAndUIStaticClass.Selected_Language.ToString().Trim()]);
				// The server fills address, size, signedness and float flag through the ref fields
				// of the local struct.
				if (!ProjectLibrary.ectserver.ReadChannelAttributes(ProjectLibrary.MyOscilloscope.DeviceFullName, oscilloscopeChannel.name, ref oscilloscopeChannel.adress, ref oscilloscopeChannel.size, ref oscilloscopeChannel.signedtype, ref oscilloscopeChannel.floattype))
				{
					result = false;
					break;
				}
				// The struct is a value type, so this stores a copy of the filled local into the
				// array slot.
				ProjectLibrary.MyOscilloscope.OscilloscopeChannels[channelIndex++] = oscilloscopeChannel;
			}
			return result;
		}

		/// <summary>
		/// Requires exactly one row with that name; zero or duplicate rows set v to 0 and return
		/// false.
		/// </summary>
		private static bool ReadOscilloscopeSearchValue(string n, out int v)
		{
			DataRow[] rows = new DataRow[0];
			bool result = false;
			// The name is inserted into the filter unescaped, which works for the constant names
			// passed by GetDeviceTablesAddress.
			rows = ProjectLibrary.MyOscilloscope.currentEctDeviceOscilloscopeTable.Select("Name = '" + n + "'");
			if (rows.Length == 1)
			{
				v = Convert.ToInt32(rows[0]["value"]);
				result = true;
			}
			else
			{
				v = 0;
				result = false;
			}
			return result;
		}

		/// <summary>
		/// Fills oc from the named entry of the oscilloscope table. The entry's value must match
		/// exactly one channel in the all-channel table, and the server must supply that channel's
		/// attributes.
		/// </summary>
		private static bool ReadOscilloscopeChannelAttrOscilloscopeSearchValue(string n, ref ProjectLibrary.OscilloscopeChannel oc)
		{
			DataRow[] rows = new DataRow[0];
			bool result = false;
			rows = ProjectLibrary.MyOscilloscope.currentEctDeviceOscilloscopeTable.Select("Name = '" + n + "'");
			if (rows.Length == 1)
			{
				oc.name = Convert.ToString(rows[0]["value"]);
				string filterExpression = "";
				if (ProjectLibrary.ectserver.DeviceIsElfOriented(ProjectLibrary.MyOscilloscope.DeviceFullName))
				{
					// Single quotes are doubled as DataTable filter syntax requires, for example
					// O'x becomes O''x.
					filterExpression = "(FactoryName = '" + oc.name.Replace("'", "''") + "')";
				}
				else
				{
					// The asterisk prefix is removed to compare numerically, for example "*12"
					// becomes TabAdr=12.
					filterExpression = "(TabAdr=" + oc.name.Replace("*", "") + ")";
				}
				if (ProjectLibrary.MyOscilloscope.currentEctDeviceAllChannelTable.Select(filterExpression).Length != 1)
				{
					// The name is cleared on a failed lookup; a failed attribute read further down
					// keeps it set.
					oc.name = "";
					return false;
				}
				if (ProjectLibrary.ectserver.ReadChannelAttributes(ProjectLibrary.MyOscilloscope.DeviceFullName, oc.name, ref oc.adress, ref oc.size, ref oc.signedtype, ref oc.floattype))
				{
					result = true;
				}
				else
				{
					result = false;
				}
			}
			else
			{
				oc.name = "";
				result = false;
			}
			return result;
		}

		/// <summary>
		/// Returns the table still owned by the parsed DataSet, or null when the XML has no table
		/// with that name.
		/// </summary>
		public static DataTable DataTableFromXMLString(string xmlData, string tablename)
		{
			StringReader textReader = new StringReader(xmlData);
			DataSet dataSet = new DataSet();
			dataSet.ReadXml(textReader);
			if (dataSet.Tables.Contains(tablename))
			{
				return dataSet.Tables[tablename];
			}
			return null;
		}

		/// <summary>
		/// Input that isn't valid Base64 is returned unchanged, after its error message is logged.
		/// </summary>
		public static string FromBase64(string Base64)
		{
			string text = Base64;
			try
			{
				byte[] bytes = Convert.FromBase64String(Base64);
				text = Encoding.UTF8.GetString(bytes);
			}
			catch (Exception ex)
			{
				CommonModuleAC.SuperDebugPrint(ex.Message);
			}
			return text;
		}

		public static string ToBase64(string plainText)
		{
			// The encoding step sits outside the try block, so a null input throws instead of
			// being logged.
			byte[] bytes = Encoding.UTF8.GetBytes(plainText);
			string result = "";
			try
			{
				result = Convert.ToString(Convert.ToBase64String(bytes));
			}
			catch (Exception ex)
			{
				CommonModuleAC.SuperDebugPrint(ex.Message);
			}
			return result;
		}

		/// <summary>
		/// Maps false to "X" and true to "V".
		/// </summary>
		public static string checkSymbol(bool parameter)
		{
			if (!parameter)
			{
				return "X";
			}
			return "V";
		}

		/// <summary>
		/// Shows one message box for each recorded error, in the order the errors were added. The
		/// list is left intact, and a none entry shows nothing.
		/// </summary>
		public static void ShowErrors(Form ownerform)
		{
			string[] stringparm = new string[0];
			using (List<ProjectLibrary.OscilloscopeError>.Enumerator enumerator = ProjectLibrary.OscilloscopeErrorList.GetEnumerator())
			{
				while (enumerator.MoveNext())
				{
					switch (enumerator.Current)
					{
					case ProjectLibrary.OscilloscopeError.UnableToCommunicateWithTheDevice:
						LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 80, stringparm);
						break;
					case ProjectLibrary.OscilloscopeError.TheOscilloscopeDatatableIsMissing:
						LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 0x51, stringparm);
						break;
					case ProjectLibrary.OscilloscopeError.ThereAreNoChannelsEnabledForTheOscilloscopeFunction:
						LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 0x52, stringparm);
						break;
					case ProjectLibrary.OscilloscopeError.TheOscilloscopeDatatableHasInvalidFormat:
						LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 0x53, stringparm);
						break;
					case ProjectLibrary.OscilloscopeError.UnableToObtainTheDataRelatingToTheChannelsEnabledForTheOscilloscopeFunction:
						LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 0x54, stringparm);
						break;
					case ProjectLibrary.OscilloscopeError.InvalidTriggerChannelValue:
						LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 0x55, stringparm);
						break;
					case ProjectLibrary.OscilloscopeError.UnableToFindTriggerChannelScaling:
						LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 0x56, stringparm);
						break;
					case ProjectLibrary.OscilloscopeError.UnableToFindAddressChannel:
					{
						// The channel-list name is shown with its first index made generic, for
						// example "List[0]" becomes "List[X]".
						string text = ProjectLibrary.MyOscilloscope.XA_ChannelAddressListAddress.name.Replace("[0]", "[X]");
						// After this resize, stringparm keeps its single element, so any message
						// boxes that follow later in the same loop also receive this parameter.
						Array.Resize<string>(ref stringparm, 1);
						stringparm[0] = text;
						LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 0x57, stringparm);
						break;
					}
					case ProjectLibrary.OscilloscopeError.UnableToConnectToCommunicationServer:
						LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 90, stringparm);
						break;
					case ProjectLibrary.OscilloscopeError.UnableToFindSuitableTriggerChannelReferenceValue:
						LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 91, stringparm);
						break;
					}
				}
			}
		}

		/// <summary>
		/// Each attribute is used only when exactly one is present; otherwise its field stays
		/// empty, and text is always passed empty.
		/// </summary>
		public static void AboutCode(Form ownerform, Assembly asm)
		{
			string text = "";
			string title = "";
			string version = "";
			string company = "";
			string copyright = "";
			string description = "";
			string product = "";
			version = asm.GetName().Version.ToString();
			if (asm.GetCustomAttributes(typeof(AssemblyTitleAttribute), false).Length == 1)
			{
				title = ((AssemblyTitleAttribute)asm.GetCustomAttributes(typeof(AssemblyTitleAttribute), false)[0]).Title;
			}
			if (asm.GetCustomAttributes(typeof(AssemblyCompanyAttribute), false).Length == 1)
			{
				company = ((AssemblyCompanyAttribute)asm.GetCustomAttributes(typeof(AssemblyCompanyAttribute), false)[0]).Company;
			}
			if (asm.GetCustomAttributes(typeof(AssemblyCopyrightAttribute), false).Length == 1)
			{
				copyright = ((AssemblyCopyrightAttribute)asm.GetCustomAttributes(typeof(AssemblyCopyrightAttribute), false)[0]).Copyright;
			}
			if (asm.GetCustomAttributes(typeof(AssemblyDescriptionAttribute), false).Length == 1)
			{
				description = ((AssemblyDescriptionAttribute)asm.GetCustomAttributes(typeof(AssemblyDescriptionAttribute), false)[0]).Description;
			}
			if (asm.GetCustomAttributes(typeof(AssemblyProductAttribute), false).Length == 1)
			{
				product = ((AssemblyProductAttribute)asm.GetCustomAttributes(typeof(AssemblyProductAttribute), false)[0]).Product;
			}
			new AboutBox(text, title, version, company, copyright, description, product, true).ShowDialog(ownerform);
		}

		/// <summary>
		/// Writes each byte as two lowercase hex digits, for example {0x0A, 0xFF} gives "0aff"; the
		/// builder capacity is two characters per byte.
		/// </summary>
		internal static string byteArrayToAlfa(byte[] ba)
		{
			StringBuilder stringBuilder = new StringBuilder(ba.Length * 2);
			foreach (byte b in ba)
			{
				stringBuilder.AppendFormat("{0:x2}", b);
			}
			return stringBuilder.ToString();
		}

		/// <summary>
		/// Passed to the device XML reader on every SelectDevice call.
		/// </summary>
		public static DorroLio.EvmeLor.AlterDeviceEnum MyAlterParameter = default(DorroLio.EvmeLor.AlterDeviceEnum);

		/// <summary>
		/// Filled by ApriComunicazione and SelectDevice and read by ShowErrors.
		/// </summary>
		public static List<ProjectLibrary.OscilloscopeError> OscilloscopeErrorList = new List<ProjectLibrary.OscilloscopeError>();

		public static DataTable ActiveConfigurationChannelTable = null;

		public static bool extern_pending_massimizzami = true;

		public static bool deviceIsSet = false;

		public static bool oscilloscopeConfigurationIsLoaded = false;

		/// <summary>
		/// Replaced by SelectDevice on every call and left null until the first one.
		/// </summary>
		public static OscilloscopeClass MyOscilloscope;

		/// <summary>
		/// Null until ApriComunicazione first runs, and set back to null by ChiudiComunicazione.
		/// </summary>
		public static ECT ectserver = null;

		public static string AssemblyName = "";

		public static string MyVersion = "";

		/// <summary>
		/// Starts in the first of the five notify-request states defined in
		/// StaticWindowsMessageClass.
		/// </summary>
		public static int extern_pending_notify_flag = StaticWindowsMessageClass.RICHIESTA_PENDENTE_DI_NOTIFICA_PRESENZA_0_AZZERATA;

		public static bool extern_pending_windowstate_received = false;

		public static int extern_pending_windowstate_val = 0;

		public static bool extern_pending_quit = false;

		public static bool extern_pending_lang = false;

		public static int extern_pending_lang_val = 0;

		public static bool extern_pending_Ceiling_received = false;

		public static int extern_Pending_Ceiling_value = 0;

		public static bool extern_Pending_Top_alignment = false;

		public static int extern_Pending_Top_value = 0;

		public static bool extern_Pending_Left_alignment = false;

		public static int extern_Pending_Left_value = 0;

		public static bool extern_Pending_Height_alignment = false;

		public static int extern_Pending_Height_value = 0;

		public static bool extern_Pending_Width_alignment = false;

		public static int extern_Pending_Width_value = 0;

		public static bool extern_Pending_reload_DEVICE = false;

		public static bool DialogIsActive = false;

		public static RemoteDeviceManagementStartStopClass HookObj = null;

		/// <summary>
		/// Filled by InitRemoting and passed to the device XML reader.
		/// </summary>
		public static IRemoteDeviceManagementInterface MyRemotableInterface = null;

		public static DorroLio.EvmeLor EvmeLorObj = null;

		public static EvneZa ECTUtilityObjAC;

		public static RemotableChartValueGetSetStartStopClass HookACObj = null;

		public static IRemotableChartValueGetSetInterface MyRemotableInterfaceAC = null;

		public static DorroLio.EvmeLor EvmeLorACObj = null;

		public static string MENU_SDB = "ECTOscilloscope";

		/// <summary>
		/// The order of these values matters only to ShowErrors, which maps each value except none
		/// to its own message.
		/// </summary>
		public enum OscilloscopeError
		{
			none,
			UnableToConnectToCommunicationServer,
			UnableToCommunicateWithTheDevice,
			TheOscilloscopeDatatableIsMissing,
			ThereAreNoChannelsEnabledForTheOscilloscopeFunction,
			TheOscilloscopeDatatableHasInvalidFormat,
			UnableToObtainTheDataRelatingToTheChannelsEnabledForTheOscilloscopeFunction,
			InvalidTriggerChannelValue,
			UnableToFindTriggerChannelScaling,
			UnableToFindAddressChannel,
			UnableToFindSuitableTriggerChannelReferenceValue
		}

		public enum OscilloscopeTrigger_e
		{
			none,
			risinig_edge,
			falling_edge
		}

		public enum VariableType_e
		{
			eVariableType_uint8,
			eVariableType_uint16,
			eVariableType_uint32,
			eVariableType_int8,
			eVariableType_int16,
			eVariableType_int32,
			eVariableType_float32,
			/// <summary>
			/// As the last member it equals 7, the number of variable types listed before it.
			/// </summary>
			eVariableType_NumberOfEnum
		}

		/// <summary>
		/// Filled through ref arguments by the server's attribute reads; name holds the server-side
		/// identifier, and displayName holds the text for the current language.
		/// </summary>
		public struct OscilloscopeChannel
		{
			public string name;

			public string displayName;

			public long adress;

			public int size;

			public bool floattype;

			public bool signedtype;
		}
	}
}
