using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.IO.Compression;
using System.IO.MemoryMappedFiles;
using System.Text;
using System.Windows.Forms;
using System.Xml;


namespace ElfXmlExporter
{
internal static class Program
{
    [STAThread]
    private static void Main()
    {
        Environment.ExitCode = (int)255;
        string[] args = Environment.GetCommandLineArgs();

        if (args.Length == 4)
        {
            string mutexname = "";
            int maxsize = 0;
            int headersize = 0;
            foreach (string s in args)
            {
                string ss = s.Trim();
                if (ss.StartsWith(@"-m"))
                {
                    if (ss.Length > 2)
                    {
                        mutexname = ss.Substring(2, ss.Length - 2);
                    }
                }
                else if (ss.StartsWith(@"-s"))
                {
                    if (ss.Length > 2)
                    {
                        try
                        {
                            maxsize = Convert.ToInt32(ss.Substring(2, ss.Length - 2));
                        }
                        catch{}
                    }
                }
                else if (ss.StartsWith(@"-h"))
                {
                    if (ss.Length > 2)
                    {
                        try
                        {
                            headersize = Convert.ToInt32(ss.Substring(2, ss.Length - 2));
                        }
                        catch{}
                    }
                }
            }

            if ((mutexname != "") && (maxsize != 0) && (headersize != 0))
            {
                try
                {
                    byte[] arr = new byte[0];
                    using (var mmf = MemoryMappedFile.OpenExisting("_elfxml_" + mutexname + "_"))
                    {
                        using (var acc = mmf.CreateViewAccessor())
                        {
                            int mlen = acc.ReadInt32(0);
                            arr = new byte[mlen];
                            acc.ReadArray(4, arr, 0, arr.Length);
                        }
                    }

                    string str1 = Encoding.GetEncoding(1252).GetString(arr, 0, arr.Length);
                    StringReader sr = new StringReader(str1);
                    System.Data.DataSet ds = new System.Data.DataSet();
                    ds.ReadXml(XmlReader.Create(sr, new XmlReaderSettings { DtdProcessing = DtdProcessing.Prohibit, XmlResolver = null }));

                    DataTable tablemain = ds.Tables["MainData"];

                    DataRow tablemain1row = tablemain.Rows[0];
                    string curvarname = (string)tablemain1row["fileName"];
                    string vname = (string)tablemain1row["idSymbolName"];
                    Int64 address = 0;
                    String value = "";

                    bool useIncludedAddressRangesList = (bool)tablemain1row["useIncludedAddressRangesList"];
                    List<string> excludedPrefixList = new List<string>();
                    DataTable tablePrefix = ds.Tables["ExcludedPrefix"];
                    foreach (DataRow r in tablePrefix.Rows)
                    {
                        excludedPrefixList.Add((string)r["prefix"]);
                    }
                    List<TALDARIO.ELF.Sections.Dwarf_analyzer.AddressRange> includedRangesList = new List<TALDARIO.ELF.Sections.Dwarf_analyzer.AddressRange>();
                    DataTable tableRange = ds.Tables["IncludedRange"];
                    foreach (DataRow r in tableRange.Rows)
                    {
                        TALDARIO.ELF.Sections.Dwarf_analyzer.AddressRange ar;
                        ar.startAddress = (UInt32)r["startAddress"];
                        ar.endAddress = (UInt32)r["endAddress"];
                        includedRangesList.Add(ar);
                    }

                    TALDARIO.ELF.Consts.DWARF_ANALYSIS_RESULTCODE resultCode = TALDARIO.ELF.ELFReader.Load2(curvarname, out TALDARIO.ELF.IELF result);
                    if (resultCode != TALDARIO.ELF.Consts.DWARF_ANALYSIS_RESULTCODE.Success)
                    {
                        Environment.ExitCode = (int)resultCode;
                        return;
                    }

                    TALDARIO.ELF.Sections.Dwarf_analyzer analyzer = new TALDARIO.ELF.Sections.Dwarf_analyzer(curvarname, result, excludedPrefixList, useIncludedAddressRangesList, includedRangesList);
                    TALDARIO.ELF.Sections.Dwarf_analyzer.ElfObjectType_ECT[] vs = new TALDARIO.ELF.Sections.Dwarf_analyzer.ElfObjectType_ECT[0];

                    resultCode = analyzer.Analyze(vname, ref vs, ref address, ref value);

                    if (resultCode == 0)
                    {
                        ds = new System.Data.DataSet();
                        System.Data.DataTable t2 = new System.Data.DataTable();
                        t2 = tablemain.Copy();
                        t2.Rows[0]["idSymbolAddress"] = address;
                        t2.Rows[0]["idSymbolValue"] = value;

                        ds.Tables.Add(t2);
                        StringWriter rowSw = new StringWriter();
                        ds.WriteXml(rowSw, System.Data.XmlWriteMode.WriteSchema);
                        string sofar2 = rowSw.ToString();
                        byte[] arr2 = Encoding.GetEncoding(1252).GetBytes(sofar2);
                        if (arr2.Length > headersize - 4)
                        {
                            resultCode = TALDARIO.ELF.Consts.DWARF_ANALYSIS_RESULTCODE.HeaderTooLarge;
                        }
                        else
                        {
                            using (var mmf2 = MemoryMappedFile.OpenExisting("_elfxml_" + mutexname + "_"))
                            {
                                using (var acc2 = mmf2.CreateViewAccessor())
                                {
                                    acc2.Write(0, arr2.Length);
                                    acc2.WriteArray(4, arr2, 0, arr2.Length);

                                    DataSet dsoutput = new DataSet("ElfVariables");

                                    DataTable dtoutput = new DataTable("Variable");

                                    DataColumn col = new DataColumn("name", System.Type.GetType("System.String"));
                                    dtoutput.Columns.Add(col);
                                    col = new DataColumn("address", System.Type.GetType("System.UInt32"));
                                    dtoutput.Columns.Add(col);
                                    col = new DataColumn("byteSize", System.Type.GetType("System.UInt32"));
                                    dtoutput.Columns.Add(col);
                                    col = new DataColumn("bitOffset", System.Type.GetType("System.UInt32"));
                                    dtoutput.Columns.Add(col);
                                    col = new DataColumn("bitSize", System.Type.GetType("System.UInt32"));
                                    dtoutput.Columns.Add(col);
                                    col = new DataColumn("flagBitValue", System.Type.GetType("System.Byte"));
                                    dtoutput.Columns.Add(col);
                                    col = new DataColumn("flagELFVarType", System.Type.GetType("System.Byte"));
                                    dtoutput.Columns.Add(col);
                                    col = new DataColumn("flagStatic", System.Type.GetType("System.Byte"));
                                    dtoutput.Columns.Add(col);

                                    col = new DataColumn("moduleName", System.Type.GetType("System.String"));
                                    dtoutput.Columns.Add(col);
                                    col = new DataColumn("functionName", System.Type.GetType("System.String"));
                                    dtoutput.Columns.Add(col);

                                    col = new DataColumn("cleanName", System.Type.GetType("System.String"));
                                    dtoutput.Columns.Add(col);

                                    for (int i = 0; i < vs.Length; i++)
                                    {
                                        tablemain1row = dtoutput.NewRow();
                                        tablemain1row["name"] = vs[i].DaDll.Name;
                                        tablemain1row["address"] = vs[i].DaDll.Address;
                                        tablemain1row["byteSize"] = vs[i].DaDll.byteSize;
                                        tablemain1row["bitOffset"] = vs[i].DaDll.bitOffset;
                                        tablemain1row["bitSize"] = vs[i].DaDll.bitSize;
                                        tablemain1row["flagBitValue"] = vs[i].DaDll.flagBitValue;
                                        tablemain1row["flagELFVarType"] = vs[i].DaDll.flagELFVarType;
                                        tablemain1row["flagStatic"] = vs[i].DaDll.flagStatic;
                                        tablemain1row["moduleName"] = vs[i].DaDll.moduleName;
                                        tablemain1row["functionName"] = vs[i].DaDll.functionName;
                                        tablemain1row["cleanName"] = vs[i].MyCleanName;
                                        dtoutput.Rows.Add(tablemain1row);
                                    }

                                    dsoutput.Tables.Add(dtoutput);

                                    StringWriter rowSw2 = new StringWriter();
                                    dsoutput.WriteXml(rowSw2, System.Data.XmlWriteMode.WriteSchema);
                                    string sofar22 = rowSw2.ToString();
                                    byte[] arrOftopdata = Encoding.GetEncoding(1252).GetBytes(sofar22);
                                    MemoryStream memoryStream = new MemoryStream();
                                    using (Stream stream = new DeflateStream(memoryStream, CompressionMode.Compress))
                                    {
                                        stream.Write(arrOftopdata, 0, arrOftopdata.Length);
                                    }
                                    byte[] arr22 = memoryStream.ToArray();

                                    if (arr22.Length > maxsize - headersize - 4)
                                    {
                                        resultCode = TALDARIO.ELF.Consts.DWARF_ANALYSIS_RESULTCODE.BodyTooLarge;
                                    }
                                    else
                                    {
                                        acc2.Write(headersize, arr22.Length);
                                        acc2.WriteArray(headersize + 4, arr22, 0, arr22.Length);
                                    }
                                }
                            }
                        }
                    }
                    Environment.ExitCode = (int)resultCode;
                }
                catch
                {
                    Environment.ExitCode = 255;
                }

                Application.Exit();
            }
            else
            {
                Environment.ExitCode = 102;
            }
        }
        else
        {
            Application.Exit();
        }
    }

    public static void SaveBinary<T>(string path, T obj, bool append = false)
    {
        using (Stream stream = File.Open(path, append ? FileMode.Append : FileMode.Create))
        {
            System.Runtime.Serialization.Formatters.Binary.BinaryFormatter f = new System.Runtime.Serialization.Formatters.Binary.BinaryFormatter();
            f.Serialize(stream, obj);
        }
    }

    public static T LoadBinary<T>(string path)
    {
        using (Stream stream = File.Open(path, FileMode.Open))
        {
            System.Runtime.Serialization.Formatters.Binary.BinaryFormatter f = new System.Runtime.Serialization.Formatters.Binary.BinaryFormatter();
            return (T)f.Deserialize(stream);
        }
    }

}
}
namespace ECTELFREADER.Properties
{
[System.Diagnostics.DebuggerNonUserCodeAttribute()]
[System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
[System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0")]
internal class Resources
{

  private static System.Resources.ResourceManager resourceMan;

  private static System.Globalization.CultureInfo resourceCulture;

  internal Resources()
  {
  }

  [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
  internal static System.Resources.ResourceManager ResourceManager
  {
    get
    {
      if (object.ReferenceEquals(resourceMan, null))
      {
        System.Resources.ResourceManager temp = new System.Resources.ResourceManager("ECTELFREADER.Properties.Resources", typeof(Resources).Assembly);
        resourceMan = temp;
      }
      return resourceMan;
    }
  }

  [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
  internal static System.Globalization.CultureInfo Culture
  {
    get
    {
      return resourceCulture;
    }
    set
    {
      resourceCulture = value;
    }
  }
}

[System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
[System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "16.10.0.0")]
internal sealed class Settings : System.Configuration.ApplicationSettingsBase
{

  private static Settings defaultInstance = ((Settings)(System.Configuration.ApplicationSettingsBase.Synchronized(new Settings())));

  public static Settings Default
  {
    get
    {
      return defaultInstance;
    }
  }
}
}
