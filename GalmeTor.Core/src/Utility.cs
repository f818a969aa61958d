/*
 * Holds the process-wide DatiGlobali, and reads a named property by reflection; an unknown
 * property name makes GetProperty return null and the call throw.
 */
using System;

using System.Windows.Forms;
using System.Reflection;
using GalmeTor.Core.ObjectModel;
using GalmeTor.Core.Properties;
namespace GalmeTor.Core
{
    public class Utility
    {
        public static DatiGlobali G_DatiGlobali { get; set; }

        public static object GetPropValue(Object src, String propName)
        {
            return src.GetType().GetProperty(propName).GetValue(src, null);
        }
    }
}
