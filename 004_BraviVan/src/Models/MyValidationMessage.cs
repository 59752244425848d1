/*
 * Holds one property's validation errors for an entity, plus a Shown flag.
 */
namespace BraviVan.Models {

    public class MyValidationMessage {

        public string EntityName { get; set; }

        public string PropertyName { get; set; }

        public string[] Errors { get; set; }

        public bool Shown { get; set; }
    }
}
