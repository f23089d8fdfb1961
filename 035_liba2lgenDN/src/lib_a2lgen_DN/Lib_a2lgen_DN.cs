using System;
using System.Text;

namespace lib_a2lgen_DN
{
  /// <summary>
  /// Entry point: validates the input files, builds the output text and optional error log, and
  /// returns a numeric result code.
  /// </summary>
  public class Lib_a2lgen_DN
  {
    /// <summary>
    /// Create an A2L file based on an Xml device database and an INI file
    /// </summary>
    /// <param name="iniFilename">INI filename</param>
    /// <param name="deviceFilename">XML device filename</param>
    /// <param name="outFilename">A2L output filename</param>
    /// <param name="flagErrorLog">A flag to enable/disable writing error log file</param>
    /// <param name="idLangDescr">Language for descriptions in A2L</param>
    /// <returns>Error code</returns>
    public int A2lgenDoA2L(string iniFilename, string deviceFilename, string outFilename, byte flagErrorLog, byte idLangDescr)
    {
      var sblist = new StringBuilder();
      var sbOK = new StringBuilder();
      IniParser.FileIniDataParser parser = null;
      IniParser.Model.IniData inidataOK = null;
      string ErrorFilename = "";
      var result = 0;
      var Exceptionstring = "";

      if (string.IsNullOrEmpty(deviceFilename))
      {
        // Empty INI filename or empty device filename
        result = 3;
        // Only the device filename is checked here; an empty INI filename is allowed.
        return result;
      }

      if (!System.IO.File.Exists(deviceFilename))
      {
        // Device file does not exist
        result = 5;
        return result;
      }

      // Note: INI file is optional

      if (!string.IsNullOrEmpty(iniFilename) && System.IO.File.Exists(iniFilename))
      {
        parser = new IniParser.FileIniDataParser();
        // a temporary file name is created
        var inifilenametmp = System.IO.Path.GetTempFileName();
        try
        {

        // to get a UTF8 encoded INI file that can be correcty parsed
        string[] linesIni = System.IO.File.ReadAllLines(iniFilename);
        var sbIni = new StringBuilder();
        foreach (var linesIniitem in linesIni)
        {
          if (linesIniitem.Trim().Length > 0 && !linesIniitem.Trim().StartsWith("#"))
          {
            _ = sbIni.AppendLine(linesIniitem);
          }
        }
        System.IO.File.WriteAllText(inifilenametmp, sbIni.ToString(), Encoding.UTF8);
        try
        {
          inidataOK = parser.ReadFile(inifilenametmp);
          // Both the MOD_PAR and MOD_COMMON sections must have keys, otherwise the INI is treated
          // as unusable (result 1).
          if ((parser is null) || (inidataOK["MOD_PAR"].Count == 0) || (inidataOK["MOD_COMMON"].Count == 0))
          {
            parser = null;
            inidataOK = null;
            result = 1;    // missing or wrong or incomplete INI file!
          }
        }
        catch (Exception ex)
        {
          Exceptionstring = ex.Message;
          // Any parse failure is only a warning; the message is kept for the error log.
          parser = null;
          inidataOK = null;
          result = 1;    // missing or wrong INI file!
        }
        }
        finally
        {
        // The temp file is deleted whether or not parsing succeeded.
        System.IO.File.Delete(inifilenametmp);
        }
      }

      if (string.IsNullOrEmpty(outFilename))
      {
        // With no output name, the device path is used with an .a2l extension, e.g. "dev.xml"
        // becomes "dev.a2l".
        outFilename = System.IO.Path.ChangeExtension(deviceFilename, ".a2l");
      }

      try
      {
        // A test open for writing finds permission or path problems before any work is done; this
        // also creates the file.
        System.IO.File.OpenWrite(outFilename).Close();
      }
      catch
      {
        return 6;   // Error while opening a2l file
      }

      if (flagErrorLog != 0)
      {
        // build error log filename
        ErrorFilename = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(outFilename), System.IO.Path.GetFileNameWithoutExtension(outFilename)) + "_error.log";
        try
        {
          System.IO.File.OpenWrite(ErrorFilename).Close();
        }
        catch
        {
          return 7;   // Error while opening error log file
        }
      }

      var a2lgen = new A2LGen();
      a2lgen.SetOutStringBuilder(sblist);

      if (flagErrorLog != 0)
      {
        a2lgen.SetErrorStringBuilder(sbOK);
      }

      // set language for descriptions
      if (idLangDescr != 0)
      {
        a2lgen.SetLangDescr(1);
      }
      else
      {
        a2lgen.SetLangDescr(0);
      }

      var read = a2lgen.ImportXMLDevice(deviceFilename);
      switch (read)
      {
        case 0:
          if (inidataOK != null)
          {
            a2lgen.SetParINIFile(iniFilename, inidataOK);
          }
          else
          {
            _ = sbOK.Append("Missing or wrong or incomplete INI file!!!").Append(Environment.NewLine).Append(Environment.NewLine);
            if (Exceptionstring != "")
            {
              _ = sbOK.Append("Error encountered while parsing INI file: " + Exceptionstring).Append(Environment.NewLine).Append(Environment.NewLine);
            }
          }

          a2lgen.WriteHeader();

          if (a2lgen.GetErrCount() != 0)
          {
            // This overwrites a result of 1 from the INI step, so the INI warning is lost when
            // other errors exist.
            result = 9;   // error in log file
          }
          break;
        case 1:
          _ = sbOK.Append("The device database does not exist!!!").Append(Environment.NewLine).Append(Environment.NewLine);
          result = 9;   // error in log file
          break;
        case 2:
          _ = sbOK.Append("Unable to parse device database!!!").Append(Environment.NewLine).Append(Environment.NewLine);
          result = 8;   // Wrong XML device file or wrong data in XML device file
          break;
        default: break;
      }

      // The output is always written, even when the device could not be parsed.
      System.IO.File.WriteAllText(outFilename, sblist.ToString(), Encoding.UTF8);
      if (flagErrorLog != 0)
      {
        System.IO.File.WriteAllText(ErrorFilename, sbOK.ToString(), Encoding.UTF8);
      }

      return result;
    }

    /// <summary>
    /// Provide error description, corresponding to the returned error code
    /// </summary>
    /// <param name="errorCode">Error code</param>
    /// <param name="errorString">Error description</param>
    /// <param name="errorStringMaxLen">Maximum number of characters</param>
    public void A2lgenGetError(int errorCode, ref string errorString, int errorStringMaxLen)
    {
      string strerr;
      switch (errorCode)
      {
        case 0: strerr = "A2L has been successfully created!!!"; break;
        case 1: strerr = "Warning: A2L created, but missing or wrong INI file!!!"; break;
        case 2: strerr = "Warning: inversion flag unused in this version."; break;
        case 3: strerr = "Error: Empty INI filename or empty device filename!!!"; break;
        case 4: strerr = "Error: INI file does not exist!!!"; break;
        case 5: strerr = "Error: Device file does not exist!!!"; break;
        case 6: strerr = "Error while opening A2L file!!!"; break;
        case 7: strerr = "Error while opening Log Error file!!!"; break;
        case 8: strerr = "Error: Wrong XML device file or wrong data in XML device file!!!"; break;
        case 9: strerr = "Check error log file for details!!!"; break;
        default: strerr = "Unknown error code!!!"; break;
      }

      // The message is cut to the caller's limit, e.g. a limit of 5 gives "Error" for code 3.
      if (strerr.Length > errorStringMaxLen)
      {
        strerr = strerr.Substring(0, errorStringMaxLen);
      }

      errorString = strerr;
    }
  }
}
