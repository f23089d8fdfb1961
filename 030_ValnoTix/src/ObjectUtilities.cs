using System;
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;

namespace ValnoTix
{
    public static class ObjectUtilities
    {
        /// <summary>Sets the grid's protected DoubleBuffered property.</summary>
        public static void DoubleBuffered(this DataGridView grid, bool setting)
        {
            typeof(DataGridView).InvokeMember("DoubleBuffered", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.SetProperty, null, grid, new object[] { setting });
        }

        /// <summary>
        /// returns a string containing the object type and all of its property values, each one a new line
        /// </summary>
        /// <param name="obj"></param>
        /// <returns></returns>
        public static string PropertyList(this object obj)
        {
            // Only public instance properties are listed. A getter that throws makes the whole
            // call throw, and a null obj throws.
            var props = obj.GetType().GetProperties();
            var sb = new StringBuilder();
            foreach (var p in props)
            {
                if (p.GetIndexParameters().Length > 0) continue;
                sb.AppendLine(p.Name + ": " + p.GetValue(obj, null));
            }
            return sb.ToString();
        }

        #region not null functions
        /// <summary>
        /// returns a CheckState that is the input object cast to CheckState if not DBNull and not null, else Unchecked
        /// </summary>
        /// <param name="o"></param>
        /// <returns></returns>
        public static CheckState NotNullCheckState(object o)
        {
            CheckState retval = CheckState.Unchecked;
            // Each NotNull function returns its default for null or DBNull and also for any failed
            // conversion, so callers cannot tell a missing value from a bad one.
            if (o == DBNull.Value || o == null)
            {
                return retval;
            }
            try
            {
                // The unboxing only accepts a boxed CheckState or a boxed int. Any other type, for
                // example a long or a string, gives Unchecked.
                retval = (CheckState)o;
            }
            catch (Exception)
            {
                retval = CheckState.Unchecked;
            }
            return retval;
        }

        /// <summary>
        /// returns a string that is the input object cast to string if not DBNull and not null, else ""
        /// </summary>
        /// <param name="o"></param>
        /// <returns></returns>
        public static string NotNullString(object o)
        {
            string retval = "";
            if (o == DBNull.Value || o == null)
            {
                return retval;
            }
            try
            {
                retval = (string)o;
            }
            catch (Exception)
            {
                retval = "";
            }
            return retval;
        }

        /// <summary>
        /// returns a string list that is the input object cast to string list if not DBNull and not null, else new string list
        /// </summary>
        public static List<string> NotNullStringList(object o)
        {
            List<string> retval = new List<string>();
            if (o == DBNull.Value || o == null)
            {
                return retval;
            }
            try
            {
                // The cast returns the same list instance, not a copy, so changes the caller makes
                // to it affect the source.
                retval = (List<string>)o;
            }
            catch (Exception)
            {
                retval = new List<string>();
            }
            return retval;
        }


        /// <summary>
        /// returns a int32 that is the input object converted to int32 if not DBNull and not null, else 0
        /// </summary>
        public static int NotNullInt32(object o)
        {
            int retval = 0;
            if (o == DBNull.Value || o == null)
            {
                return retval;
            }
            try
            {
                // Convert.ToInt32 accepts numeric strings and rounds non-integer values to even,
                // for example 2.5 gives 2 and 3.5 gives 4. Values out of range give 0.
                retval = Convert.ToInt32(o);
            }
            catch (Exception)
            {
                retval = 0;
            }
            return retval;
        }


        /// <summary>
        /// returns a boolean that is the input object cast to bool if not DBNull and not null, else false
        /// </summary>
        public static bool NotNullBoolean(object o)
        {
            bool retval = false;
            if (o == DBNull.Value || o == null)
            {
                return retval;
            }
            try
            {
                // Convert.ToBoolean accepts "True" and "False" as strings, and any nonzero number
                // gives true. Other strings give false.
                retval = Convert.ToBoolean(o);
            }
            catch (Exception)
            {
                retval = false;
            }
            return retval;
        }
        #endregion
    }
}
