using System;
using CalneZa;
using System.Collections.Generic;
using System.Data;


namespace Asap3ClassLibrary
{
	public class Asap3Calibration
	{
		public AddressS e4startAddress;
		public AddressS ramstartAddress;
		public bool Enabled;
		public List<DataRow> AsapDescriptors;
		public DataRow CalibrationMemoryMapRow;
		public int CalibrationSize;
		public int DescriptorSize;
		public bool Authorized;

		/// <summary>
		/// Calibration data arrays start empty and are resized only once calibration data is
		/// available.
		/// </summary>
		public byte[] e4Data;  //Contiene una mappa di calibrazione che non viene mai alterata dalla comunicazione su ramdata	
		public byte[] ramData; //Contiene la rappresentazione delle calibrazioni in RAM. Può essere modificata
		public bool PausaFlag;

		public long DD_ByteUpdateDelay;
		public int DD_PageSize;
		public int MaxDownloadBuffer;
		public bool ReadOnlyFlag;

		public int[] indiceOggettoLim;
		public double[] limitiCalcolati;
		public OggettoDescrittoreClass[] OGGETTI_ARRAY;


		public Asap3Calibration()
		{
			Enabled = false;
			AsapDescriptors = new List<DataRow>();
			e4startAddress = new AddressS();
			ramstartAddress = new AddressS();
			CalibrationSize = 0;
			DescriptorSize = 0;
			Authorized = false;
			//inizialmente non ho dati  per le calibrazioni dimensiono a 0 il byte array
			Array.Resize<byte>(ref e4Data, 0);
			Array.Resize<byte>(ref ramData, 0);
			PausaFlag = false;
			DD_ByteUpdateDelay = 0;
			// A page size of 1 is the default until a real page size is set.
			DD_PageSize = 1;
			MaxDownloadBuffer = 0;

			ReadOnlyFlag = false;

			// Room for 30 computed limits and the indices of their objects.
			Array.Resize<int>(ref indiceOggettoLim, 30);
			Array.Resize<double>(ref limitiCalcolati, 30);
		}
	}



	public class Asap3CalibrationItem
	{
		OggettoDescrittoreClass _descriptorItem;
		ulong _e4startAddress;
		float _minValue, _maxValue, _minIncrement;
		int _calibrationTypeIndex;

		public Asap3CalibrationItem(int _calibrationTypeIndex, ulong _e4startAddress, OggettoDescrittoreClass _descriptorItem)
		{
			this._calibrationTypeIndex = _calibrationTypeIndex;
			this._e4startAddress = _e4startAddress;
			this._descriptorItem = _descriptorItem;

			double dTmin = 0;
			double dTmax = 0;

			// Limits are computed from descriptor row 2, which also supplies Unit and Format; the
			// descriptor must have at least three rows or this throws.
			_descriptorItem.riga[2].RigaMinMaxIngCalcolato(_descriptorItem.BytesSingolaVar, _descriptorItem.lunghezza_in_bytes,
					 _descriptorItem.Signed, _descriptorItem.FloatValue, ref dTmin, ref dTmax);

			// The double limits are narrowed to float, so very large or very precise limits lose
			// precision here.
			_minValue = (float)dTmin;
			_maxValue = (float)dTmax;

			var rigaDes = _descriptorItem.riga[2];
			double x0 = EvneZa.Bintoing_X(0, rigaDes.ParaDes1, rigaDes.ParaDes2, rigaDes.ParaDes3, rigaDes.ParaDes4, (int)_descriptorItem.BytesSingolaVar, _descriptorItem.Signed);
			double x1 = EvneZa.Bintoing_X(1, rigaDes.ParaDes1, rigaDes.ParaDes2, rigaDes.ParaDes3, rigaDes.ParaDes4, (int)_descriptorItem.BytesSingolaVar, _descriptorItem.Signed);

			// The step is the scaled distance between raw codes 0 and 1. For a linear conversion
			// with gain 0.5, x0 = offset and x1 = offset + 0.5, so the increment is 0.5.
			_minIncrement= (float)(x1-x0);
		}

		public OggettoDescrittoreClass DescriptorItem
		{
			get
			{
				return _descriptorItem;
			}
		}

		public int CalibrationTypeIndex
		{
			get
			{
				return _calibrationTypeIndex;
			}
		}

		public string AsapName
		{
			get { return _descriptorItem.ASAPName; }
		}


		/// <summary>
		/// Return true if the address returned by the FullAddress property contains the ELF/MAP address 
		/// of the characteristic. When false the FullAddress returned contain the E4 address
		/// </summary>
		public bool ASAP3UsesELFAddress
		{
			get { return _descriptorItem.ASAP3UsesELFAddress; }
		}

		/// <summary>
		/// With an ELF/MAP address the descriptor address is used as is; otherwise the address is
		/// the E4 start address plus the item's byte offset. Example: start 0x8000 and offset 0x20
		/// give 0x8020.
		/// </summary>
		public ulong FullAddress
		{
			get
			{
				ulong fullAddress = 0;

				if (_descriptorItem.ASAP3UsesELFAddress)
				{
					fullAddress = _descriptorItem.Address;
				}
				else
				{
					fullAddress = _e4startAddress;
					fullAddress += (ulong)_descriptorItem.byte_inizio.QByte;
				}

				return fullAddress;
			}
		}

		public ulong RelativeAddress
		{
			get { return (ulong)_descriptorItem.byte_inizio.QByte; }
		}

		public int Size
		{
			get { return (_descriptorItem.lunghezza_in_bytes.QByte); }
		}

		public int NByteSingleValue
		{
			get { return (int)_descriptorItem.BytesSingolaVar; }
		}

		public bool IsSigned
		{
			get { return _descriptorItem.Signed; }
		}

		public bool IsFloat
		{
			get { return _descriptorItem.FloatValue; }
		}


		/// <summary>
		/// Minimum scaled value for the item
		/// </summary>
		public float MinimunValue
		{
			get { return _minValue; }
		}


		/// <summary>
		/// Maximum scaled value for the item
		/// </summary>
		public float MaximunValue
		{
			get { return _maxValue; }
		}


		/// <summary>
		/// Minimum increment foreseen for the calibration
		/// </summary>
		public float MinimumIncrement
		{
			get { return _minIncrement; }
		}


		/// <summary>
		/// Return unit associated to the characteristic
		/// </summary>
		public string Unit
		{
			get { return _descriptorItem.riga[2].Unita; }
		}


		/// <summary>
		/// Return format string associated to the characteristic
		/// </summary>
		public string Format
		{
			get { return _descriptorItem.riga[2].Format; }
		}



		/// <summary>
		/// Type 1 items are single values and always report 1 x 1. Other types report their
		/// breakpoint counts, which may be zero for an axis that is not used.
		/// </summary>
		public void GetDimensions(ref int xDim, ref int yDim)
		{
			if (_descriptorItem.tipo == 1)
			{
				xDim = 1;
				yDim = 1;
			}
			else
			{
				xDim = _descriptorItem.Bp1Count;
				yDim = _descriptorItem.Bp2Count;
			}
		}

	}
}
