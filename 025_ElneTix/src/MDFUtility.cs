/*
 * Writes one part's time channel and value channels to an MDF file using MDFWriter. GeneraMDF2
 * reads the first time channel's values and copies every value channel into a channels-by-samples
 * matrix, turning invalid samples into NaN. It also collects the chart's left-side bands and
 * passes everything to the writer. Each failure returns false and, unless silent is set, shows a
 * numbered message.
 */
using System;
using System.Collections.Generic;
using CalneZa;

using Microsoft.VisualBasic;

namespace ElneTix
{
    public static class MDFUtility
    {
        /// <summary>
        /// Returns false for NaN, positive or negative infinity, double.MaxValue and
        /// double.MinValue (the most negative double). For example HasValue(double.MaxValue) is
        /// false and HasValue(0) is true.
        /// </summary>
        public static bool HasValue(double value)
        {
            return !(double.IsNaN(value) || double.IsInfinity(value) || value == double.MaxValue || value == double.MinValue);
        }

        //genera file MDF speciale compatibile all'ASAM-MDF 4
        //in questo caso occorrono molte più informazioni
        //silent: se silent, non mostra alcun messaggio
        public static bool GeneraMDF2(System.Windows.Forms.Form EFIChartParentForm, Arction.WinForms.Charting.LightningChartUltimate m_mainChart, string targetfile, PartClass myparteo, bool silent)
        {
            bool ret = false;

            // With no time channel there is nothing to export, so message 55 is shown and false is
            // returned.
            if (myparteo.CanaleTempi.Length == 0)
            {
                if (!silent)
                {
                    string[] strinserimento = null;
                    LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(EFIChartParentForm, MsgBoxStyle.OkOnly, 55, strinserimento);
                }
                return ret;
            }

            MemoryBasedChannel[] TimeChannelSet = myparteo.CanaleTempi;
            MemoryBasedChannel[] YChannelSet = myparteo.CoordinatePuntiCanale;

            double[] tempi = new double[] { };
            // Only the first time channel is used. Its length sets the number of columns in the
            // matrix.
            if (!TimeChannelSet[0].GetValues(ref tempi))
            {
                if (!silent)
                {
                    string[] strinserimento = null;
                    LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(EFIChartParentForm, MsgBoxStyle.OkOnly, 51, strinserimento);
                }
                return ret;
            }

            double[,] ySendoutMatrixInput = new double[0, 0];
            try
            {
                // Allocates one row per value channel and one column per time sample. An
                // allocation exception, for example for very large sizes, is caught and reported
                // with message 51.
                ySendoutMatrixInput = new double[YChannelSet.Length, tempi.Length];
            }
            catch
            {
                if (!silent)
                {
                    string[] strinserimento = null;
                    LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(EFIChartParentForm, MsgBoxStyle.OkOnly, 51, strinserimento);
                }
                return ret;
            }

            for (int i = 0; i <= YChannelSet.Length - 1; i++)
            {
                double[] singlechYValues = new double[] { };
                if (!YChannelSet[i].GetValues(ref singlechYValues))
                {
                    if (!silent)
                    {
                        string[] strinserimento = null;
                        LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(EFIChartParentForm, MsgBoxStyle.OkOnly, 51, strinserimento);
                    }
                    return ret;
                }
                // Column getindex of row i holds channel i's sample at tempi[getindex].
                for (int getindex = 0; getindex <= tempi.Length - 1; getindex++)
                {
                    if (MDFUtility.HasValue(singlechYValues[getindex]))
                    {
                        ySendoutMatrixInput[i, getindex] = singlechYValues[getindex];
                    }
                    else
                    {
                        // Samples that fail HasValue are written as NaN, so the writer gets one
                        // consistent marker for missing data.
                        ySendoutMatrixInput[i, getindex] = Double.NaN;
                    }
                }
            }

            List<BandClass> banda = new List<BandClass>();
            //==
            //riempimento di bande
            //==
            banda.Clear();
            // Keeps only bands whose Tag holds CommonEnums.SIDE.LEFT. Each is recorded with its
            // begin and end values and its index in the chart's band list.
            for (int counta = 0; counta < m_mainChart.ViewXY.Bands.Count; counta++)
            {
                //inserisce solo le bande orizzontali
                if (((CommonEnums.SIDE)m_mainChart.ViewXY.Bands[counta].Tag) == CommonEnums.SIDE.LEFT)
                {
                    BandClass x = new BandClass(m_mainChart.ViewXY.Bands[counta].ValueBegin, m_mainChart.ViewXY.Bands[counta].ValueEnd, counta);
                    banda.Add(x);
                }
            }



            MDFWriter writer = new MDFWriter(targetfile, myparteo.IntestazioneMiaSessione, myparteo.Duration, myparteo.DataInizioParte, myparteo.UTCTimeOffsetInMinutes, myparteo.Channels, TimeChannelSet, YChannelSet, banda);

            List<string> warnings = new List<string>();
            List<string> warnmessages = new List<string>();
            string[] strcomboselection = null;
            // Any collected warning messages are joined with CRLF into one text shown as message
            // 32. Success message 1 follows, and a failed write shows message 10, all of them only
            // when silent is false.
            if (writer.Write(ref warnings, ref warnmessages, tempi, ySendoutMatrixInput))
            {
                if (warnmessages.Count > 0)
                {
                    string[] messaggiomultilinea = warnmessages.ToArray();
                    string messaggiomultilineafinal = string.Join("\r\n", messaggiomultilinea);
                    if (!silent)
                    {
                        string[] strinserimento = new string[] { messaggiomultilineafinal };
                        LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(EFIChartParentForm, MsgBoxStyle.OkOnly, 32, strinserimento);
                    }
                }
                if (!silent)
                {
                    LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(EFIChartParentForm, MsgBoxStyle.OkOnly, 1, strcomboselection);
                }
                ret = true;
            }
            else
            {
                if (!silent)
                {
                    LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(EFIChartParentForm, MsgBoxStyle.OkOnly, 10, strcomboselection);
                }
                ret = false;
            }

            return ret;

        }
    }
}
