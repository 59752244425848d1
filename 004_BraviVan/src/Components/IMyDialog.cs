using PridaTra;

namespace BraviVan.Components
{
    /// <summary>
    /// Common face of screen dialog and edit dialog, kept in the screen's dialog registry
    /// </summary>
    public interface IMyDialog
    {
        /// <summary>
        /// Registry key, the type name of the dialog's screen
        /// </summary>
        string Name { get; }
        /// <summary>
        /// Dialog is edit dialog
        /// </summary>
        bool IsEditable { get; }
        /// <summary>
        /// Dialog is open
        /// </summary>
        bool IsOpen { get; }
        /// <summary>
        /// Dialog is the active one
        /// </summary>
        bool IsActive { get; set; }
        /// <summary>
        /// Rendered dialog frame
        /// </summary>
        MyDialog Dialog { get; }
        /// <summary>
        /// Data entity in dialog name
        /// </summary>
        string EntityName { get; }
        /// <summary>
        /// Dialog is read only
        /// </summary>
        bool IsReadOnly { get; }
        /// <summary>
        /// Dialog data can be deleted
        /// </summary>
        bool CanDelete { get; }
        /// <summary>
        /// Dialog buttons are set
        /// </summary>
        bool HasButtons { get; }
        /// <summary>
        /// Dialog data is a new entity
        /// </summary>
        bool IsNewEntity { get; }
        /// <summary>
        /// Combobox in dialog is opened
        /// </summary>
        bool ComboIsOpen { get; set; }
        /// <summary>
        /// Time the dialog was shown, null while hidden
        /// </summary>
        long? ShowTimeTicks { get; }
        /// <summary>
        /// Dialog zindex value
        /// </summary>
        int Zindex { get; set; }
        /// <summary>
        /// Tab remembered for the dialog
        /// </summary>
        int? SelectedTab { get; set; }
        /// <summary>
        /// Tab control of the dialog
        /// </summary>
        string TabControl { get; set; }
        /// <summary>
        /// Request from API completed
        /// </summary>
        void RequestCompleted(ApiWorkerRequest request);
        /// <summary>
        /// Render dialog
        /// </summary>
        void Render();
    }
}
