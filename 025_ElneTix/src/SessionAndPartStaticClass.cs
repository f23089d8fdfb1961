/*
 * Keeps the sessions loaded for the main side and the compare side in static fields. It offers
 * helpers to clear a side, reload it from a data file through LogLoader, and pick a session and
 * part index. LoadSessionsAndParts first empties the chosen side's list, calling each part's
 * Clean, and then loads into it. SelectSessionAndPart then chooses indexes into whatever list it
 * is given, either through a dialog or by checking the indexes passed in.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using CalneZa;
using ECTSCLibrary2;

namespace ElneTix
{
    public static class SessionAndPartStaticClass
    {
        // variabili condivise tra tutte le session
        public static List<SessionClass> Sessioni_Apertura_Main;
        /// <summary>
        /// Parte_Main and Parte_Compare start as null and nothing in this class assigns them.
        /// </summary>
        public static PartClass Parte_Main = null;
        public static List<SessionClass> Sessioni_Apertura_Compare;
        public static PartClass Parte_Compare = null;






        /// <summary>
        /// Calls Clean on every part before emptying each session's part list and then the session
        /// list itself. A null list does nothing, and sessions whose parti is null are skipped.
        /// </summary>
        public static void ClearSessions(List<SessionClass> LocalSessioni)
        {
            if (LocalSessioni != null)
            {
                foreach (SessionClass sessione in LocalSessioni)
                {
                    if (sessione.parti != null)
                    {
                        foreach (PartClass part in sessione.parti)
                        {
                            part.Clean();
                        }
                        sessione.parti.Clear();
                    }
                }
                LocalSessioni.Clear();
            }
        }





        public static bool LoadSessionsAndParts(Form ownerform, ProgressBar progressBarX1,
                                                        bool interactionFlag, int side, ref String filename, ref List<SessionClass> Sessioni_Apertura,
                                                        out int errorCode, out string errorString)
        {
            errorCode = 0;
            errorString = "";

            // side 0 selects the main list; any other value selects the compare list.
            if (side == 0) //MAIN
            {
                Sessioni_Apertura = Sessioni_Apertura_Main;
            }
            else //COMPARE
            {
                Sessioni_Apertura = Sessioni_Apertura_Compare;
            }



            // Clearing happens before the load, so a failed load leaves this side empty instead of
            // still holding the previous data.
            ClearSessions(Sessioni_Apertura);

            //--------------------------------------------
            //(.EBL e .ETL e .CSV ) file loading
            //--------------------------------------------
            LogLoader objLogLoader = new LogLoader(SettingsStaticClass.ApplicationLevelSettingsObj);
            // The list is passed by reference, so the loader may fill it or replace it; the result
            // reaches the caller only through the Sessioni_Apertura parameter.
            if (objLogLoader.LoadGenericDataFileWithOrWithoutFileName(ownerform, progressBarX1, interactionFlag, ref filename, ref Sessioni_Apertura, out errorCode, out errorString) == false)
            {
                objLogLoader.EliminaSessioniEPartiCollegate();

                // A message is shown only for a positive error code and only in interactive mode;
                // a failure with code 0 returns false without a message.
                if (errorCode > 0)
                {
                    string[] replace = new string[0];
                    if (interactionFlag) LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 3, replace);
                }
                return false;
            }
            else //load ok!
            {
                return true;
            }
        }







        /// <summary>
        /// Interactive mode resets both indexes to 0 and lets the dialog set them. Otherwise the
        /// given indexes are only compared with the counts: with 2 sessions, SessionIndex 2 returns
        /// false.
        /// </summary>
        public static bool SelectSessionAndPart(Form ownerform, bool interactionFlag, List<SessionClass> Sessioni_Apertura, ref int SessionIndex_inout, ref int PartIndex_inout)
        {
            PartClass parte = new PartClass(CommonEnums.dataFileTypeEnum.none);

            //------------------------------------------------------------------
            //selezione della sessione,parte e segnale da utilizzare
            //------------------------------------------------------------------
            if (interactionFlag)
            {
                SessionIndex_inout = 0;
                PartIndex_inout = 0;

                if (LanguageAndUIStaticClass.SelectSessionAndPartUI(ownerform, Sessioni_Apertura, ref SessionIndex_inout, ref PartIndex_inout) == false)
                {
                    string[] replace = { "" };
                    if (interactionFlag) LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 3, replace);
                    return false;
                }

                return true;
            }
            else
            {
                // la sessione e la parte indicate sono valide?
                if ((Sessioni_Apertura.Count > SessionIndex_inout) && (Sessioni_Apertura[SessionIndex_inout].parti.Count > PartIndex_inout))
                {
                    return true; // si
                }
                else
                {
                    return false; // no non sono valide
                }


            }


        }

    }
}
