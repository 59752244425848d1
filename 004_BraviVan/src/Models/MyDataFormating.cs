namespace BraviVan.Models
{
    /// <summary>
    /// Format časty string
    /// </summary>
    public class MyDataFormating
    {
        /// <summary>
        /// Vráti DataTime stringFormat
        /// </summary>
        public static string GetFormatString(DateTimeForm form)
        {
            // The default branch falls back to the minutes format, so a date like 5.3.2024 14:07
            // has no seconds.
            string Format = form switch
                        {
                            DateTimeForm.onlydate => "{0:d.M.yyyy}",
                            DateTimeForm.onlytime => "{0:H:mm:ss}",
                            DateTimeForm.minutes => "{0:d.M.yyyy H:mm}",
                            DateTimeForm.full => "{0:d.M.yyyy H:mm:ss}",
                            _ => "{0:d.M.yyyy H:mm}",
                        };
            return Format;
        }

        /// <summary>
        /// The DateTimeForm
        /// </summary>
        public enum DateTimeForm
        {
            /// <summary>
            /// The full
            /// </summary>
            full = 0,

            /// <summary>
            /// The onlydate
            /// </summary>
            onlydate = 1,

            /// <summary>
            /// The minutes
            /// </summary>
            minutes = 2,

            /// <summary>
            /// The onlytime
            /// </summary>
            onlytime = 3
        }
    }

}
