/*
 * Reads values by position from an object array with typed access, returning the type's default
 * for an index past the end or a null entry. A JObject entry is converted with ToObject. An Int32
 * request goes through Convert.ToInt32, so a long 5 becomes 5. Any other request is a direct cast,
 * which throws if the type does not match.
 */
namespace BraviVan.Models {
    using Newtonsoft.Json.Linq;
    using System;

    public class MyScreenParams {

        private readonly object[] values;

        public MyScreenParams(object[] data) {
            this.values = data ?? throw new ArgumentNullException(nameof(data));
        }

        public T GetValue<T>(int index) {
            if (this.values.Length <= index) {
                return default;
            }
            var data = this.values[index];
            if (data == null) {
                return default;
            }
            if (data.GetType() == typeof(JObject)) {
                return ((JObject)data).ToObject<T>();
            }
            if (typeof(T) == typeof(Int32)) {
                return (T)(Object)Convert.ToInt32(data);
            }
            return (T)data;
        }
    }
}
