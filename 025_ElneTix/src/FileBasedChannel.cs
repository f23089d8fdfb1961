using System;
using System.IO;
using CalneZa;

namespace ElneTix
{
    /// <summary>
    /// class to handle with channels that are saved on the disk.
    /// </summary>
    public class FileBasedChannel : ICloneable
    {
        //Backup file name.
        private string fileName;

        //Length of backup array.
        private int itemCount;

        //Is array active?
        private bool enabled;

        //Variable to remember if array is persistent.
        private bool persistent;

        /// <summary>
        /// Constructor -non persistent.
        /// </summary>
        /// <param name="_itemCount"></param>
        public FileBasedChannel(int _itemCount)
        {
            //Create temporary file.
            fileName = Path.GetTempFileName();

            //Set item count.
            itemCount = _itemCount;

            //Set persistent flag.
            persistent = false;
        }

        /// <summary>
        /// Method to set a file name.
        /// </summary>
        /// <param name="_myFile"></param>
        public void SetFileName(string _myFile)
        {
            // A non-persistent channel removes its old file first; otherwise only the name is
            // replaced and the old file is left on disk. The next SetValues creates the new one.
            if (!persistent && _myFile != fileName)
            {
                Clean();
            }
            fileName = _myFile;
        }

        /// <summary>
        /// Method to get file name.
        /// </summary>
        /// <returns></returns>
        public string GetFileName()
        {
            return fileName;
        }

        /// <summary>
        /// Method to set count of items in backup array.
        /// </summary>
        /// <param name="_itemcount"></param>
        public void SetArrayLength(int _itemcount)
        {
            // This changes the count only, not the file, so later reads use this length.
            itemCount = _itemcount;
        }

        /// <summary>
        /// Method to get count of items in backup array.
        /// </summary>
        /// <returns></returns>
        public int GetArrayLength()
        {
            return itemCount;
        }

        /// <summary>
        /// Method to enable/disable array content for reading
        /// </summary>
        /// <param name="_enabled"></param>
        public void SetEnabled(bool _enabled)
        {
            // This flag is only stored here and has no effect on reading or writing in this class.
            enabled = _enabled;
        }

        /// <summary>
        /// Method to get status of array.
        /// </summary>
        /// <returns></returns>
        public bool GetEnabled()
        {
            return enabled;
        }

        /// <summary>
        /// Method to set persistent status.
        /// </summary>
        /// <param name="_persistent"></param>
        public void SetPersistent(bool _persistent)
        {
            persistent = _persistent;
        }

        /// <summary>
        /// Get persistent status.
        /// </summary>
        /// <returns></returns>
        public bool GetPersistent()
        {
            return persistent;
        }

        /// <summary>
        /// Method to resize backup array.
        /// </summary>
        /// <param name="Values"></param>
        public bool ResizeArray(ref double[] Values)
        {
            try
            {
                // The array is resized to the stored item count: extra values are dropped and new
                // slots are zero.
                Array.Resize(ref Values, itemCount);
                return true;
            }
            catch (Exception exc)
            {
                CommonModuleAC.SuperDebugPrint(exc.Message);
                return false;
            }
        }

        /// <summary>
        /// Method to set values in backup array.
        /// </summary>
        /// <param name="Values"></param>
        public bool SetValues(double[] Values)
        {
            // Any failure is logged and reported as false instead of thrown; itemCount keeps its
            // old value in that case.
            try
            {
                //Create backup file.
                using (BinaryWriter binaryWriter =
                    new BinaryWriter(new FileStream(fileName, FileMode.Create, FileAccess.ReadWrite)))
                {

                //Move to begin within file.
                binaryWriter.Seek(0, SeekOrigin.Begin);

                //Allocate array to contain data.
                var buffer = new byte[0];
                // Each double takes 8 bytes in the file, so 1000 values give an 8000-byte buffer;
                // BlockCopy then copies the raw in-memory bytes with no conversion.
                Array.Resize(ref buffer, Values.Length*8);

                //Copy double data to buffer.
                Buffer.BlockCopy(Values, 0, buffer, 0, buffer.Length);

                //Write buffer to disk.
                binaryWriter.Write(buffer);

                //Close backup file.
                binaryWriter.Close();
                }

                //Store item count.
                itemCount = Values.Length;
                // The count is updated only after the file is written and closed.
                return true;
            }
            catch (Exception exc)
            {
                CommonModuleAC.SuperDebugPrint(exc.Message);
                return false;
            }
        }

        /// <summary>
        /// Method to set values in backup array from a BinaryWriter object.
        /// </summary>
        /// <param name="doubleValuesSourceBinaryWriter"></param>
        public bool SetValues(BinaryWriter doubleValuesSourceBinaryWriter)
        {
            // The source stream is read from its start no matter where it was positioned, and its
            // position is left at the end afterward.
            try
            {
                //Calc and store length of source stream.
                int ihrnSourceLength = Convert.ToInt32(doubleValuesSourceBinaryWriter.BaseStream.Length);

                //Set transfer block size.
                int ihrnCurrentTransferBlockSize = ihrnSourceLength;

                // The loop is do/while, so an empty source still runs once with a zero-length
                // block and leaves an empty backup file.
                int ihrnPosition = 0;

                // Blocks are capped at 10485760 bytes (10 MB), so a 25 MB source is copied as 10
                // MB, 10 MB and a final 5 MB block.
                int ihrnMaxTransferBlockSize = Convert.ToInt32(10485760);

                if (ihrnSourceLength > ihrnMaxTransferBlockSize)
                {
                    ihrnCurrentTransferBlockSize = ihrnMaxTransferBlockSize;
                }

                //Goto to start of source file.
                doubleValuesSourceBinaryWriter.Seek(0, SeekOrigin.Begin);

                //Create backup file.
                using (var ioDestinationBinaryWriter =
                    new BinaryWriter(new FileStream(fileName, FileMode.Create, FileAccess.ReadWrite)))
                {

                //Move to begin within backup file.
                ioDestinationBinaryWriter.Seek(0, SeekOrigin.Begin);

                //Start transfer.
                do
                {
                    // The last block is shortened to the bytes that remain, so the loop ends
                    // exactly at the source length.
                    if ((ihrnPosition + ihrnCurrentTransferBlockSize) > ihrnSourceLength)
                    {
                        ihrnCurrentTransferBlockSize = ihrnSourceLength - ihrnPosition;
                    }

                    //Create transfer buffer.
                    var buffer = new byte[0];
                    Array.Resize(ref buffer, ihrnCurrentTransferBlockSize);

                    //Read data from byte[] stream.
                    doubleValuesSourceBinaryWriter.BaseStream.Read(buffer, 0, ihrnCurrentTransferBlockSize);

                    //Write buffer data to backup file.
                    ioDestinationBinaryWriter.Write(buffer);

                    //Calculate actual position.
                    ihrnPosition += ihrnCurrentTransferBlockSize;
                } while (ihrnPosition < ihrnSourceLength);

                //Close backup file.
                ioDestinationBinaryWriter.Close();
                }

                //Store item count.
                itemCount = Convert.ToInt32(ihrnSourceLength/8.0);
                // The count is set from the byte length divided by 8, e.g. 8000 bytes give 1000
                // items; a length that is not a multiple of 8 is rounded by Convert.ToInt32.
                return true;
            }
            catch (Exception exc)
            {
                CommonModuleAC.SuperDebugPrint(exc.Message);
                return false;
            }
        }

        /// <summary>
        /// Method to get values from backup array.
        /// </summary>
        /// <param name="Values"></param>
        public bool GetValues(ref double[] Values)
        {
            // Values is resized to itemCount before the file is read, so the caller gets an array
            // of that length even if the file holds fewer values.
            try
            {
                //Open backup file.
                using (BinaryReader binaryReader =
                    new BinaryReader(new FileStream(fileName, FileMode.Open, FileAccess.Read)))
                {

                //Move to begin within file.
                binaryReader.BaseStream.Seek(0, SeekOrigin.Begin);

                //Resize item count.
                Array.Resize(ref Values, itemCount);

                //Create transfer array.
                var buffer = new byte[0];
                // The buffer is sized from the file length, not from itemCount, so the BlockCopy
                // below needs the file to hold at most itemCount*8 bytes; with itemCount 100 the
                // file must not exceed 800 bytes.
                Array.Resize(ref buffer, Convert.ToInt32(binaryReader.BaseStream.Length));

                //Read data into array.
                binaryReader.BaseStream.Read(buffer, 0, Convert.ToInt32(binaryReader.BaseStream.Length));

                //Close backup file.
                binaryReader.Close();

                //Copy bytes to values array.
                Buffer.BlockCopy(buffer, 0, Values, 0, buffer.Length);
                }
                return true;
            }
            catch (Exception exc)
            {
                CommonModuleAC.SuperDebugPrint(exc.Message);
                return false;
            }
        }

        #region ICloneable Members

        /// <summary>
        /// Make a copy of a class.
        /// </summary>
        /// <returns></returns>
        public object Clone()
        {
            // The clone starts as a shallow copy, so itemCount, enabled and persistent all match
            // the source.
            FileBasedChannel _clone = null;
            _clone = (FileBasedChannel) MemberwiseClone();
            // MemberwiseClone copies the file name too, so the copy gets its own temporary file;
            // otherwise both objects would share one file and either finalizer could delete it.
            _clone.fileName = Path.GetTempFileName();
            try
            {
                // The copy overwrites the empty temporary file; if it fails, the clone still has
                // its own file name but holds no data.
                System.IO.File.Copy(fileName, _clone.fileName, true);
            }
            catch (Exception exc)
            {
                CommonModuleAC.SuperDebugPrint(exc.Message);
            }
            return _clone;
        }

        #endregion

        /// <summary>
        /// Method to clean backup file.
        /// </summary>
        public void Clean()
        {
            try
            {
                // The file may already be gone, for example after an earlier Clean, so a missing
                // file is skipped rather than treated as an error.
                if (File.Exists(fileName))
                {
                    System.IO.File.Delete(fileName);
                }
            }
            catch (Exception exc)
            {
                CommonModuleAC.SuperDebugPrint(exc.Message);
            }
        }

        /// <summary>
        /// Destructor.
        /// </summary>
        ~FileBasedChannel()
        {
            // Persistent channels keep their file after collection; all others delete it here,
            // which also removes the file created by the constructor.
            if (!persistent)
            {
                Clean();
            }
        }
    }
}
