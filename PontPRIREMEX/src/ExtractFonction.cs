/*
 * Three async entry points, each taking and returning plain objects, forward their input as
 * strings to static methods of ExportPriremex.ExportPRIREMEX. A null or missing input returns an
 * "Invalid input" error string. Exceptions thrown by the forwarded call come back as an error
 * string in the task result instead of faulting it. No state is shared between the methods, and
 * since none awaits anything, each call runs synchronously before its task is returned.
 */
using System;
using System.IO;
using System.Threading.Tasks;
using System.Dynamic;
using System.Collections.Generic;

namespace PontPRIREMEX
{
    public class ExtractFonction
    {
        public async Task<Object> AnalyseCompta(Object filePath)
        {
            if (filePath != null)
            {
                try
                {
                    return ExportPriremex.ExportPRIREMEX.Analyse_COMPTA(filePath.ToString());
                }
                catch (Exception e)
                {
                    return $"Erreur dans AnalyseCompta : {e.Message}";
                }
            }else
            {
                return "Erreur dans AnalyseCompta : Invalid input!";
            }

        }

        public async Task<Object> ExportFileOrListePriremex(Object input)
        {
            // This cast sits outside the try, so a non-dictionary input faults the returned task
            // rather than yielding an error string.
            IDictionary<string,object> dico = (IDictionary<string,object>)input;
            // An absent key maps to null, which sends the call to the invalid-input branch.
            object ipl = dico.TryGetValue("ipl",out object v1)? v1: null;
            object path = dico.TryGetValue("path", out object v2) ? v2 : null;
            object filePriremex = dico.TryGetValue("filePriremex", out object v3) ? v3 : null;
            object listeToExport = dico.TryGetValue("listeToExport", out object v4) ? v4 : null;

            if (ipl!=null && path!=null && filePriremex != null && listeToExport != null)
            {
                try
                {
                    // Only a value's ToString text is forwarded, whatever its original type.
                    return ExportPriremex.ExportPRIREMEX.ExportFileOrListePriremex(ipl.ToString(), path.ToString(), filePriremex.ToString(), listeToExport.ToString());
                }
                catch (Exception e)
                {
                    return $"Erreur dans Export File : {e.Message}";
                }
            }
            else
            {
                return "Erreur dans Export File : Invalid input!";
            }

        }

        public async Task<Object> TraitementDP(Object ipl)
        {

            if (ipl!=null)
            {

                try
                {
                    // Error strings and results share the same return channel, so the caller must
                    // tell them apart.
                    return ExportPriremex.ExportPRIREMEX.TraitementDP(ipl.ToString());
                }
                catch (Exception e)
                {
                    return $"Erreur dans TraitementDP : {e.Message}";
                }
            }
            else
            {
                return "Erreur dans TraitementDP : Invalid Input!";
            }
        }

    }
}
