/*
 * Looks up display text for an identifier and falls back to the identifier itself, so a missing
 * "COPY" entry yields "COPY".
 */
using System.Collections.Generic;

namespace ValnoTix
{
    public static class Menu
    {
        public static string TranslatedString(string id,
            Dictionary<string, string> translatedstring)
        {
            if (translatedstring.ContainsKey(id))
            {
                return translatedstring[id];
            }
            return id;
        }
    }
}
