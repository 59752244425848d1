using System.Globalization;
using System.Reflection;
using BraviVan.Models;
using Newtonsoft.Json.Linq;

namespace BraviVan
{
    /// <summary>
    /// Display formats and helpers shared by the components.
    /// </summary>
    public static class BlazorFunctions
    {
        private const string WarningPrefix = "WRN|";
        private static readonly NumberFormatInfo DecimalFormat = new() { NumberGroupSeparator = " ", NumberDecimalSeparator = "," };
        /// <summary>
        /// Each message with a flag that is true for a warning ("WRN|" prefix, which is removed) and
        /// false for an error.
        /// </summary>
        public static IEnumerable<KeyValuePair<string, bool>> GetErrors(string[] errors)
        {
            List<KeyValuePair<string, bool>> ret = [];
            if (errors == null)
                return ret;
            foreach (var err in errors)
            {
                if (err != null && err.StartsWith(WarningPrefix))
                    ret.Add(new(err[WarningPrefix.Length..], true));
                else
                    ret.Add(new(err, false));
            }
            return ret;
        }
        /// <summary>
        /// Digits grouped by spaces and a decimal comma, e.g. 1234.5 gives "1 234,5". Without
        /// decimals the value keeps its own decimal places, trailing zeros dropped.
        /// </summary>
        public static string ShowDecimal(decimal? value, int? decimals = null)
        {
            if (value == null)
                return null;
            if (decimals == null)
                return value.Value.ToString("#,##0.############################", DecimalFormat);
            return value.Value.ToString("N" + decimals.Value, DecimalFormat);
        }
        public static string ShowDate(DateTimeOffset? value, MyDataFormating.DateTimeForm form)
        {
            if (value == null)
                return "";
            return string.Format(MyDataFormating.GetFormatString(form), value.Value.LocalDateTime);
        }
        /// <summary>
        /// Copies each JSON value onto the writable property of the same name, converted to the
        /// property's type. Names the target lacks are skipped.
        /// </summary>
        public static void UpdateObjectWithJObject(JObject source, object target)
        {
            if (source == null || target == null)
                return;
            var props = target.GetType().GetProperties(BindingFlags.Public | BindingFlags.Instance);
            foreach (var jp in source.Properties())
            {
                PropertyInfo pi = props.FirstOrDefault(e => e.Name == jp.Name) ?? props.FirstOrDefault(e => string.Equals(e.Name, jp.Name, StringComparison.OrdinalIgnoreCase));
                if (pi == null || !pi.CanWrite || pi.GetIndexParameters().Length > 0)
                    continue;
                pi.SetValue(target, jp.Value.Type == JTokenType.Null ? null : jp.Value.ToObject(pi.PropertyType));
            }
        }
    }
}
