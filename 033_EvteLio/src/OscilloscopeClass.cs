/*
 * Drives a device's oscilloscope function through ectserver channel reads and writes. Each Send
 * method writes one group of settings: the trigger, the period multiplier and buffer usage, the
 * acquired channel address list, and start or reset. Each matching check method reads the same
 * channels back and compares them with the values the UI would send. The XA_ fields name the
 * device channels used, and their name is read directly, so they must be set before any Send or
 * check method runs. Failures add entries to OscilloscopeErrorList and return false;
 * TriggerConversion is shared by the trigger send and its check, so both compute identical values.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using ElneTix;
using GallaNor;
using CalneZa;
using static EvteLio.ProjectLibrary;

namespace EvteLio
{
	public class OscilloscopeClass
	{
		/// <summary>
		/// Factory names of the channels to acquire, in order. SendAcquiredChannelsList writes
		/// their addresses in this order, and the check compares them position by position.
		/// </summary>
		public List<string> selectedChannelFactoryNamesList;
		public Dictionary<string, string> chartChannelsGUIDFormFactoryNameDictionary;
		public DataTable currentEctDeviceAllChannelTable;
		public DataTable currentEctDeviceOscilloscopeTable;
		public DataTable currentEctDeviceScalingTable;
		public SessionClass chartSession;
		public string DeviceBaseName;
		public string DeviceFullName;
		public string deviceDescription;
		public int deviceEFIID;
		public OscilloscopeChannel XA_StartStopAddress;
		public OscilloscopeChannel XA_TriggerChannelAddressAddress;
		public OscilloscopeChannel XA_TriggerChannelVariableTypeAddress;
		public OscilloscopeChannel XA_TriggerTypeAddress;
		public OscilloscopeChannel XA_TriggerChannelReferenceValueAddress;
		public OscilloscopeChannel XA_PediodAddress;
		public OscilloscopeChannel XA_PediodMultplierAddress;
		public int MaximumChannelCount;
		public OscilloscopeChannel XA_ChannelCountAddress;
		public OscilloscopeChannel XA_ChannelAddressListAddress;
		public OscilloscopeChannel XA_DataBufferPercentageAddress;
		public OscilloscopeChannel XA_AfterTriggerEventDataBufferPercentageAddress;
		public OscilloscopeChannel XA_RecordingStatusAddress;
		public OscilloscopeChannel XA_DataAddress;
		public OscilloscopeChannel XA_RecordIndexAddress;
		public OscilloscopeChannel XA_RecordCountAddress;
		public OscilloscopeChannel[] OscilloscopeChannels;
		public bool DeviceIsCorrectAndCommunicationIsWorking;
		public string FileName;
		public bool HasChanged;

		public OscilloscopeClass()
		{
			selectedChannelFactoryNamesList = new List<string>();
			chartChannelsGUIDFormFactoryNameDictionary = new Dictionary<string, string>();
			DeviceBaseName = "";
			DeviceFullName = "";
			deviceDescription = "";
			FileName = "";
			FileName = "";
			HasChanged = false;
			DeviceIsCorrectAndCommunicationIsWorking = false;
			MaximumChannelCount = 0;
			OscilloscopeChannels = new OscilloscopeChannel[0];
			chartChannelsGUIDFormFactoryNameDictionary = new Dictionary<string, string>();
		}

		/// <summary>
		/// Calls Clean on each part before emptying the list. Does nothing when there is no session
		/// or no part list.
		/// </summary>
		public void ClearSession()
		{
			if (chartSession != null && chartSession.parti != null)
			{
				foreach (PartClass p1 in chartSession.parti)
				{
					p1.Clean();
				}
				chartSession.parti.Clear();
			}
		}

		/// <summary>
		/// Resolves the trigger settings into what the device expects. _Address and _ELFVarType
		/// describe the trigger channel, PhysicalValue is the reference text parsed and passed
		/// through the channel's scaling, and vartok names the channel the reference value goes to.
		/// Returns false on parse failure, on a missing or ambiguous channel row, on missing
		/// scaling, or when no reference channel fits.
		/// </summary>
		private bool TriggerConversion(string TriggerChannelName, byte TriggerType, string TriggerChannelStringValue, out float PhysicalValue, out bool bFloat, out string vartok, out uint _Address, out byte _ELFVarType)
		{
			long v = 0;
			bool is_big = false;
			int n = 0;
			int lvalx = 0;
			PhysicalValue = 0;
			bFloat = false;
			vartok = "";
			ectserver.ReadChannelAttributes(DeviceFullName, TriggerChannelName, ref v, ref n, ref is_big, ref bFloat);
			// lvalx codes the value kind (3 float, 2 big, 1 otherwise). It is the value matched
			// against the ELFVarType column when another reference channel has to be picked.
			if (bFloat)
			{
				lvalx = 3;
			}
			else if (is_big)
			{
				lvalx = 2;
			}
			else
			{
				lvalx = 1;
			}
			_Address = (uint)v;
			_ELFVarType = 0;
			// Combines size and flags: n = 2 with is_big gives 4, and n = 4 with bFloat gives 6.
			// Any size other than 1, 2 or 4 leaves it at 0.
			switch (n)
			{
				case 1:
					if (is_big)
					{
						_ELFVarType = 3;
					}
					else
					{
						_ELFVarType = 0;
					}
					break;
				case 2:
					if (is_big)
					{
						_ELFVarType = 4;
					}
					else
					{
						_ELFVarType = 1;
					}
					break;
				case 4:
					if (bFloat)
					{
						_ELFVarType = 6;
					}
					else if (is_big)
					{
						_ELFVarType = 5;
					}
					else
					{
						_ELFVarType = 2;
					}
					break;
			}
			// Commas become dots so both decimal separators parse under the invariant culture:
			// "12,5" becomes 12.5. A thousands separator breaks this, since "1,000.5" turns into
			// "1.000.5" and fails to parse.
			TriggerChannelStringValue = TriggerChannelStringValue.Replace(",", ".");
			double dRefVal = 0.0;
			try
			{
				dRefVal = Convert.ToDouble(TriggerChannelStringValue, CultureInfo.InvariantCulture);
			}
			catch
			{
				OscilloscopeErrorList.Add(OscilloscopeError.InvalidTriggerChannelValue);
				return false;
			}
			string ect_var_next = "";
			// On ELF-oriented devices the row is found by factory name, with single quotes doubled
			// for the DataTable filter syntax. Other devices use the table address, with any '*'
			// removed from the name.
			if (ectserver.DeviceIsElfOriented(MyOscilloscope.DeviceFullName))
			{
				ect_var_next = "FactoryName = '" + TriggerChannelName.Replace("'", "''") + "'";
			}
			else
			{
				ect_var_next = "TabAdr = " + TriggerChannelName.Replace("*", "");
			}
			DataRow[] ect_variable_table = new DataRow[0];
			if (MyOscilloscope.currentEctDeviceAllChannelTable != null)
			{
				ect_variable_table = MyOscilloscope.currentEctDeviceAllChannelTable.Select(ect_var_next);
			}
			// Exactly one matching row is required. Zero or several rows return false without
			// recording an error.
			if (ect_variable_table.Length == 1)
			{
				DataRow[] tr = MyOscilloscope.currentEctDeviceScalingTable.Select("ID = '" + Convert.ToString(ect_variable_table[0]["Channel_ScalingID"]) + "'");
				if (tr.Length == 1)
				{
					double ScaleG1 = Convert.ToDouble(tr[0]["G1"], CultureInfo.InvariantCulture);
					double ScaleO1 = Convert.ToDouble(tr[0]["O1"], CultureInfo.InvariantCulture);
					double ScaleG2 = Convert.ToDouble(tr[0]["G2"], CultureInfo.InvariantCulture);
					double ScaleO2 = Convert.ToDouble(tr[0]["O2"], CultureInfo.InvariantCulture);
					// G3 and O3 are optional columns; when absent they default to 1 and 0.
					double ScaleG3 = 1;
					if (MyOscilloscope.currentEctDeviceScalingTable.Columns.Contains("G3"))
					{
						ScaleG3 = Convert.ToDouble(tr[0]["G3"], CultureInfo.InvariantCulture);
					}
					double ScaleO3 = 0;
					if (MyOscilloscope.currentEctDeviceScalingTable.Columns.Contains("O3"))
					{
						ScaleO3 = Convert.ToDouble(tr[0]["O3"], CultureInfo.InvariantCulture);
					}
					ScaleConverter sc = new ScaleConverter(ScaleG1, ScaleO1, ScaleG2, ScaleO2, ScaleG3, ScaleO3, 1, 0, 0, 0, 0);
					bool ing = false;
					PhysicalValue = (float)sc.IngToIng_Scaled_to_Orig_X_Double(dRefVal, ref ing);
				}
				else
				{
					OscilloscopeErrorList.Add(OscilloscopeError.UnableToFindTriggerChannelScaling);
					return false;
				}
			}
			else
			{
				return false;
			}

			long vi2 = 0;
			int did = 0;
			bool b = false;
			bool b2 = false;
			if (ectserver.ReadChannelAttributes(DeviceFullName, XA_TriggerChannelReferenceValueAddress.name, ref vi2, ref did, ref b, ref b2))
			{
				vartok = XA_TriggerChannelReferenceValueAddress.name;
				// The reference-value channel is used as is when its float flag, big flag and size
				// all match the trigger channel. Otherwise the code looks for another channel at
				// the same address whose size is at least n and whose ELFVarType equals lvalx.
				// Rows are sorted by NByteSingleValue, so the smallest fit wins; the address is
				// written as 0x plus eight hex digits, e.g. 0x1A2B gives "0x00001A2B".
				if (bFloat != b2 || is_big != b || n != did)
				{
					DataRow[] ect_variable_table2 = MyOscilloscope.currentEctDeviceAllChannelTable.Select("Address = '0x" + vi2.ToString("X").PadLeft(8, '0') + "' AND NByteSingleValue >= " + n.ToString() + " AND ELFVarType = " + lvalx.ToString(), "NByteSingleValue");
					if (ect_variable_table2.Length >= 1)
					{
						vartok = (string)ect_variable_table2[0]["FactoryName"];
					}
					else if (TriggerType > 0)
					{
						OscilloscopeErrorList.Add(OscilloscopeError.UnableToFindSuitableTriggerChannelReferenceValue);
						return false;
					}
				}
				return true;
			}
			// Reached when the reference-value channel's attributes cannot be read; no error is
			// recorded.
			return false;
		}

		public bool SendTrigger(string TriggerChannelName, byte TriggerType, string TriggerChannelStringValue)
		{
			float PhysicalValue;
			bool bFloat;
			string vartok;
			uint addr;
			byte _ELFVarType;

			// The reference value is written first, then the trigger address, the variable type
			// and the trigger type. Write results are not checked, so true only means the
			// conversion succeeded.
			if (TriggerConversion(TriggerChannelName, TriggerType, TriggerChannelStringValue, out PhysicalValue, out bFloat, out vartok, out addr, out _ELFVarType))
			{
				// Float reference values are formatted with 10 decimals, integer ones with none.
				if (bFloat)
				{
					ectserver.WriteChannelValue(DeviceFullName, vartok, StringModule.NUM_to_STRINGA_decimali_significativi((double)PhysicalValue, (short)10, "."));
				}
				else
				{
					ectserver.WriteChannelValue(DeviceFullName, vartok, StringModule.NUM_to_STRINGA_decimali_significativi((double)PhysicalValue, (short)0, "."));
				}
				ectserver.WriteChannelValue(DeviceFullName, XA_TriggerChannelAddressAddress.name, addr.ToString("0"));
				ectserver.WriteChannelValue(DeviceFullName, XA_TriggerChannelVariableTypeAddress.name, _ELFVarType.ToString("0"));
				ectserver.WriteChannelValue(DeviceFullName, XA_TriggerTypeAddress.name, TriggerType.ToString("0"));
				return true;
			}
			return false;
		}

		/// <summary>
		/// Recomputes the trigger data as SendTrigger does and reads each written channel back.
		/// Returns false when conversion fails or at the first mismatch.
		/// </summary>
		public bool UITriggerDataMatchECUTriggerData(string TriggerChannelName, byte TriggerType, string TriggerChannelStringValue)
		{
			bool bRes = true;
			float PhysicalValue;
			bool bFloat;
			string vartok;
			uint addr;
			byte _ELFVarType;

			if (TriggerConversion(TriggerChannelName, TriggerType, TriggerChannelStringValue, out PhysicalValue, out bFloat, out vartok, out addr, out _ELFVarType))
			{
				if (bFloat)
				{
					string o = "";
					ectserver.ReadChannelValue(DeviceFullName, vartok, ref o);
					bool kl = false;
					// Floats are compared with a tolerance of one ten-thousandth of the value,
					// floored at 1e-8: for 250 the tolerance is 0.025. For zero or a negative
					// value the floor applies.
					double abp = PhysicalValue / 10000f;
					if (abp < 1e-08)
					{
						abp = 1e-08;
					}
					if (!MathModule.uguaglianzaTollerante((double)PhysicalValue, StringModule.ValVirgole(o, ref kl), abp))
					{
						bRes = false;
						return bRes;
					}
				}
				else
				{
					string o = "";
					ectserver.ReadChannelValue(DeviceFullName, vartok, ref o);
					// Integer values must match the device text exactly as SendTrigger formats
					// them.
					if (StringModule.NUM_to_STRINGA_decimali_significativi((double)PhysicalValue, (short)0, ".") != o)
					{
						bRes = false;
						return bRes;
					}
				}
				string ou = "";
				ectserver.ReadChannelValue(DeviceFullName, XA_TriggerChannelAddressAddress.name, ref ou);
				if (addr.ToString("0") != ou)
				{
					bRes = false;
					return bRes;
				}
				string ou2 = "";
				ectserver.ReadChannelValue(DeviceFullName, XA_TriggerChannelVariableTypeAddress.name, ref ou2);
				if (_ELFVarType.ToString("0") != ou2)
				{
					bRes = false;
					return bRes;
				}
				string ou3 = "";
				ectserver.ReadChannelValue(DeviceFullName, XA_TriggerTypeAddress.name, ref ou3);
				if (TriggerType.ToString("0") != ou3)
				{
					bRes = false;
					return bRes;
				}
			}
			else
			{
				bRes = false;
				return bRes;
			}
			return bRes;
		}

		/// <summary>
		/// Values are written as plain integers, with no range check here. A write the device
		/// refuses or fails records UnableToCommunicateWithTheDevice and returns false.
		/// </summary>
		public bool SendPeriodAndDataBufferUsage(int BasePeriodMultiplier, int DataPercentage, int DataPercentageAfterTrigger)
		{
			// The && chain short-circuits, so after the first failed write the later ones are not
			// attempted.
			if (ectserver.WriteChannelValue(DeviceFullName, XA_PediodMultplierAddress.name, BasePeriodMultiplier.ToString("0"))
				&& ectserver.WriteChannelValue(DeviceFullName, XA_DataBufferPercentageAddress.name, DataPercentage.ToString("0"))
				&& ectserver.WriteChannelValue(DeviceFullName, XA_AfterTriggerEventDataBufferPercentageAddress.name, DataPercentageAfterTrigger.ToString("0")))
			{
				return true;
			}
			if (!OscilloscopeErrorList.Contains(OscilloscopeError.UnableToCommunicateWithTheDevice))
			{
				OscilloscopeErrorList.Add(OscilloscopeError.UnableToCommunicateWithTheDevice);
			}
			return false;
		}

		/// <summary>
		/// Reads the three channels back and compares their text with the integers formatted as
		/// SendPeriodAndDataBufferUsage formats them. Returns false at the first difference.
		/// </summary>
		public bool UIPeriodAndDataBufferUsageDataMatchECUPeriodAndDataBufferUsageData(int BasePeriodMultiplier, int DataPercentage, int DataPercentageAfterTrigger)
		{
			bool bRes = true;
			
			
			string w = "";
			ectserver.ReadChannelValue(DeviceFullName, XA_PediodMultplierAddress.name, ref w);
			if (BasePeriodMultiplier.ToString("0") != w)
			{
				bRes = false;
				return bRes;
			}
			
			string x = "";
			
			ectserver.ReadChannelValue(DeviceFullName, XA_DataBufferPercentageAddress.name, ref x);
			if (DataPercentage.ToString("0") != x)
			{
				bRes = false;
				return bRes;
			}
			
			string y = "";
			
			ectserver.ReadChannelValue(DeviceFullName, XA_AfterTriggerEventDataBufferPercentageAddress.name, ref y);
			if (DataPercentageAfterTrigger.ToString("0") != y)
			{
				bRes = false;
				return bRes;
			}
			
			return bRes;
		}

		/// <summary>
		/// Writes the channel count, then packs each selected channel's address into one byte
		/// block. The block is written to memory at the address-list channel's address. Each entry
		/// takes addrty bytes (the size reported for the address-list channel) and starts at p1 *
		/// addrty.
		/// </summary>
		public bool SendAcquiredChannelsList()
		{
			bool bRes = true;
			
			// The count is sent before the list and its write result is ignored. An empty
			// selection writes 0 and a zero-length block.
			ectserver.WriteChannelValue(DeviceFullName, XA_ChannelCountAddress.name, selectedChannelFactoryNamesList.Count.ToString("0"));
			string addr_next = XA_ChannelAddressListAddress.name;
			long addr = 0;
			int addrty = 0;
			bool bBig = false;
			bool bFloat = false;
			if (!ectserver.ReadChannelAttributes(DeviceFullName, addr_next, ref addr, ref addrty, ref bBig, ref bFloat))
			{
				if (!OscilloscopeErrorList.Contains(OscilloscopeError.UnableToFindAddressChannel))
				{
					OscilloscopeErrorList.Add(OscilloscopeError.UnableToFindAddressChannel);
				}
				bRes = false;
			}
			else
			{
				int datasize = addrty * selectedChannelFactoryNamesList.Count;
				byte[] DATA = new byte[datasize];
				for (int p1 = 0; p1 < selectedChannelFactoryNamesList.Count; p1++)
				{
					string ect_variable_name = selectedChannelFactoryNamesList[p1];
					long addr2 = 0;
					bool bBig2 = false;
					bool bFloat2 = false;
					int addrty2 = 0;
					// If a channel's attributes cannot be read, the loop stops and nothing is
					// written to memory, though the count has already been sent.
					if (!ectserver.ReadChannelAttributes(DeviceFullName, ect_variable_name, ref addr2, ref addrty2, ref bBig2, ref bFloat2))
					{
						if (!OscilloscopeErrorList.Contains(OscilloscopeError.UnableToFindAddressChannel))
						{
							OscilloscopeErrorList.Add(OscilloscopeError.UnableToFindAddressChannel);
						}
						bRes = false;
						break;
					}
					
					// Each address is taken as 32 bits. BitConverter yields host byte order, and
					// the bytes are reversed when GetLSBMSB reports false for the device.
					byte[] data2 = BitConverter.GetBytes((uint)addr2);
					if (!ectserver.GetLSBMSB(MyOscilloscope.DeviceFullName))
					{
						Array.Reverse(data2);
					}
					data2.CopyTo(DATA, p1 * addrty);
				}
				if (bRes)
				{
					ectserver.WriteMemoryArea(DeviceFullName, (ulong)addr, datasize, DATA, 4, 20);
				}
			}
			return bRes;
		}

		/// <summary>
		/// Checks the device's count and address list against the current selection. Local
		/// addresses are resolved first; then addrty * count bytes are read from the list address
		/// and decoded entry by entry. For example, two channels with addrty 4 read 8 bytes, with
		/// entries at offsets 0 and 4.
		/// </summary>
		public bool UIAcquiredChannelsListMatchesECUAcquiredChannelsList()
		{
			bool bRes = true;
			
			string channelCount = "";
			ectserver.ReadChannelValue(DeviceFullName, XA_ChannelCountAddress.name, ref channelCount);
			if (selectedChannelFactoryNamesList.Count.ToString("0") != channelCount)
			{
				bRes = false;
				return bRes;
			}
			
			List<string> selectedAddresses = new List<string>();
			for (int p1 = 0; p1 < selectedChannelFactoryNamesList.Count; p1++)
			{
				string ect_variable_name = selectedChannelFactoryNamesList[p1];
				long addr2 = 0;
				bool bBig2 = false;
				bool bFloat2 = false;
				int addrty2 = 0;
				if (!ectserver.ReadChannelAttributes(DeviceFullName, ect_variable_name, ref addr2, ref addrty2, ref bBig2, ref bFloat2))
				{
					if (!OscilloscopeErrorList.Contains(OscilloscopeError.UnableToObtainTheDataRelatingToTheChannelsEnabledForTheOscilloscopeFunction))
					{
						OscilloscopeErrorList.Add(OscilloscopeError.UnableToObtainTheDataRelatingToTheChannelsEnabledForTheOscilloscopeFunction);
					}
					bRes = false;
					return bRes;
				}
				
				selectedAddresses.Add(addr2.ToString("0"));
			}
			string addr_next = XA_ChannelAddressListAddress.name;
			long addr = 0;
			int addrty = 0;
			bool bBig = false;
			bool bFloat = false;
			if (!ectserver.ReadChannelAttributes(DeviceFullName, addr_next, ref addr, ref addrty, ref bBig, ref bFloat))
			{
				if (!OscilloscopeErrorList.Contains(OscilloscopeError.UnableToFindAddressChannel))
				{
					OscilloscopeErrorList.Add(OscilloscopeError.UnableToFindAddressChannel);
				}
				bRes = false;
				return bRes;
			}
			
			int datasize = addrty * selectedChannelFactoryNamesList.Count;
			byte[] DATA = new byte[datasize];
			if (!ectserver.ReadMemoryArea(DeviceFullName, (ulong)addr, (uint)datasize, ref DATA))
			{
				if (!OscilloscopeErrorList.Contains(OscilloscopeError.UnableToFindAddressChannel))
				{
					OscilloscopeErrorList.Add(OscilloscopeError.UnableToFindAddressChannel);
				}
				bRes = false;
				return bRes;
			}
			
			List<string> deviceAddresses = new List<string>();
			for (int p1 = 0; p1 < selectedChannelFactoryNamesList.Count; p1++)
			{
				byte[] data2 = new byte[addrty];
				Array.Copy(DATA, p1 * addrty, data2, 0, addrty);
				// Uses the same byte-order rule as SendAcquiredChannelsList, so the decoded value
				// is comparable.
				if (!ectserver.GetLSBMSB(MyOscilloscope.DeviceFullName))
				{
					Array.Reverse(data2);
				}
				
				long deviceAddress = 0;
				// Sizes 2, 4 and 8 are decoded; any other size leaves the address at 0.
				if (addrty == 2)
				{
					deviceAddress = BitConverter.ToUInt16(data2, 0);
				}
				else if (addrty == 4)
				{
					deviceAddress = BitConverter.ToUInt32(data2, 0);
				}
				else if (addrty == 8)
				{
					deviceAddress = BitConverter.ToInt64(data2, 0);
				}
				
				deviceAddresses.Add(deviceAddress.ToString("0"));
			}
			
			// Addresses are compared as decimal text in selection order, so a reordered selection
			// counts as a mismatch.
			for (int aj = 0; aj < selectedChannelFactoryNamesList.Count; aj++)
			{
				if (selectedAddresses[aj] != deviceAddresses[aj])
				{
					bRes = false;
					return bRes;
				}
			}
			
			return bRes;
		}

		public void SendStartCommand()
		{
			// Recording status is cleared to 0 before start/stop is set to 1. Neither write result
			// is checked.
			ectserver.WriteChannelValue(DeviceFullName, XA_RecordingStatusAddress.name, "0");
			ectserver.WriteChannelValue(DeviceFullName, XA_StartStopAddress.name, "1");
		}

		public void SendResetCommand()
		{
			// Writes 2 to the same start/stop channel that SendStartCommand sets to 1.
			ectserver.WriteChannelValue(DeviceFullName, XA_StartStopAddress.name, "2");
		}
	}
}
