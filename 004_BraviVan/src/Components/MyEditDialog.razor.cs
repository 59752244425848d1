/*
 * Edits a copy of one entity in a Blazor modal that can show a full detail form, a compact
 * quick-add form or a bulk view of selected rows. ShowDialog loads the EntitySetting for the
 * entity's type, copies the original into a new EditContext through reflection in SetContext, and
 * OnAfterRenderAsync finishes the opening once child controls have registered their quick-add
 * settings through AddQuickAddSetting. Field edits pass through EditContext_OnFieldChanged and
 * HasPropertyValueChanged, which keep PropertyChangedValues; that drives HasBeenChanged and the
 * Save button. Save and AddDetail raise SubmitChanges and then read ChangesCommited, which
 * CommitChanges<T> and DeleteItem set. BuildRenderTree chooses what to draw from Status.
 */
using PridaTra;
using BraviVan.Models;
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Forms;
using Microsoft.AspNetCore.Components.Rendering;
using Microsoft.AspNetCore.Components.Web;
using Microsoft.JSInterop;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.ComponentModel.Design.Serialization;
using System.Linq;
using System.Reflection;
using System.Threading.Tasks;
using static BraviVan.Components.MyDialog;

namespace BraviVan.Components
#nullable disable
{
  public class MyEditDialog : ComponentBase, IDisposable, IMyDialog
  {




    /// <summary>
    /// Worked out in OnAfterRenderAsync: true only when a registered quick-add setting has
    /// SerialNumber above -1, a Setting is loaded, Screen.HWT is false and inserting is not denied.
    /// It is also passed to the settings editor in OpenDialogSettings.
    /// </summary>
    private bool QuickAddavailable = false;
    /// <summary>
    /// Status decides what BuildRenderTree draws: hidden draws nothing, detail the full MyDialog,
    /// quickadd the MyQuickAdd form, and selected the grid of selected rows.
    /// </summary>
    public enum DiagStatus
    {
      hidden,
      detail,
      quickadd,
      selected
    }

    public DiagStatus Status = DiagStatus.hidden;

    /// <summary>
    /// Passed to OnShownWithParam at the end of SetContext; ItemToEdit is the edit copy, not the
    /// object given to ShowDialog.
    /// </summary>
    public class OpenArgs
    {
      public object ItemToEdit { get; set; }
      public MyEditDialog EditDialog { get; set; }
      public object[] ParamsArray { get; set; }
    }

    public class CloseArgs
    {
      public bool Success { get; set; }
      public bool HasBeenDeleted { get; set; }
      public MyEditDialog EditDialog { get; set; }
      public object[] ParamsArray { get; set; }
    }

    private bool _HasBeenChanged;

    /// <summary>
    /// Set in ShowDialog from Screen.GetGrids for the original item; the next-record arrow and
    /// arrow-key navigation require it.
    /// </summary>
    private bool HasGrid = false;


    /// <summary>
    /// Both lists must have entries; the result goes to MyQuickAdd as its HasSelected parameter.
    /// </summary>
    private bool HasSelected
    {
      get{ return Selected.Items.Any() && Selected.ColumnsToShow.Any(); }
    }

    private bool IsNew = false;
    private MySelectedSettings Selected;
    /// <summary>
    /// The object given to ShowDialog. The form edits a reflection copy in EditContext.Model, and
    /// this object stays the baseline for change tracking and CompareEntity until CommitChanges,
    /// ValueHasChanged or AddDetail sync values into it.
    /// </summary>
    private object OriginalValue;

    /// <summary>
    /// Makes OnAfterRenderAsync call Screen.SetActiveDialog(this) once per opening, on the first
    /// render after MyDialog has reported itself through OnShown; ShowDialog resets it.
    /// </summary>
    private bool ActiveDialogSet;

    private bool IsLogItem = false;

    /// <summary>
    /// Null until a child calls AddQuickAddSetting. ShowDialog sets it back to null, and
    /// OnAfterRenderAsync waits for it to be non-null before it reveals the dialog.
    /// </summary>
    private List<MyQuickAddSetting> Props;


    /// <summary>
    /// Id of the edit copy. "new" marks an unsaved record for permissions, focus and buttons; null
    /// whenever there is no EditContext, for example after HideDialog.
    /// </summary>
    private string ItemId
    {
      get
      {
        if (EditContext != null) { return ((ApiDataBase)EditContext.Model).Id; }
        return null;
      }
    }

    [Inject]
    public IServiceProvider ServiceProvider { get; set; }
    public MyDialog Dialog { get; set; }

    public EntitySetting Setting { get; set; }


    public bool IsActive { get; set; }

    public bool ComboIsOpen { get; set; }

    /// <summary>
    /// UTC ticks taken when ShowDialog starts; HideDialog clears them to null.
    /// </summary>
    public long? ShowTimeTicks { get; private set; }

    public string TabControl { get; set; }

    /// <summary>
    /// A false flag takes the new value directly. A true flag first reads Screen.PocetZmen and
    /// discards the result, and only then stores the value.
    /// </summary>
    public bool HasBeenChanged
    {
      get
      {
        return _HasBeenChanged;
      }
      private set
      {
        if (!_HasBeenChanged) { _HasBeenChanged = value; return; }
        _ = Screen.PocetZmen;
        _HasBeenChanged = value;
      }
    }
    /// <summary>
    /// Holds the p_ReadOnly argument of ShowDialog. While true the edit button can show (unless
    /// HideEditButton is set), and EditValue clears it.
    /// </summary>
    private bool? ReadOnly { get;  set; }

    /// <summary>
    /// Disables the Save button and picks its colour; a read-only dialog always counts as
    /// unchanged, even if fields differ.
    /// </summary>
    public bool NoChanges
    {
      get
      {
        if (IsReadOnly) { return true; }
        return (!HasBeenChanged);
      }
    }

    private string SaveColor
    {
      get
      {
        if (NoChanges) { return "black"; }
        return "blue";
      }
    }

    /// <summary>
    /// Without a Setting the dialog is read-only. New records need CanInsert and existing ones need
    /// CanUpdate; for example Id "42" with CanUpdate false gives true.
    /// </summary>
    public bool IsReadOnly
    {
      get
      {
        if (Setting == null) { return true; }
        if (ItemId == "new" && !Setting.CanInsert) { return true; }
        if (ItemId != "new" && !Setting.CanUpdate) { return true; }
        return false;
      }
    }

    /// <summary>
    /// Quick-add mode never closes on update. Without a Setting the answer is true. When
    /// Setting.UpdateAndClose is null it falls back to the inverse of CloseAndAdd: CloseAndAdd true
    /// gives false, so Save then sets NextEntity.
    /// </summary>
    public bool UpdateAndClose
    {
      get
      {
        if (Setting == null) { return true; }
        if (QuickAddEnabled) { return false; }
        if(Setting.UpdateAndClose == null) { return !Setting.CloseAndAdd; }
        return (bool)Setting.UpdateAndClose;
      }
    }

    [Parameter]
    public bool HideLog { get; set; }

    [Parameter]
    public bool HideNextEntry { get; set; }

    [Parameter]
    public bool HideEditNext { get; set; }

    [Parameter]
    public bool CloseConfirmDisabled { get; set; }

    /// <summary>
    /// Not a component parameter: ShowDialog assigns it from its newCallBack argument. AddDetail
    /// invokes it to get the next item, and IsQuickAdd needs it to have a delegate.
    /// </summary>
    public EventCallback<MyQuickAddItem> SetNewForQuickAdd { get; set; }


    [Parameter]
    public bool HideDialogAfterCommit { get; set; } = true;


    [Parameter]
    public bool HideEditButton { get; set; } = true;


    /// <summary>
    /// Rebuilds the selection from the current model, hands it to the parent through SetSelected,
    /// and only after that switches rendering to the quick-add form.
    /// </summary>
    private async void SwitchToQuick()
    {
      QuickAddEnabled= true;
      Selected = new MySelectedSettings(Screen, EditContext.Model);
      await SetSelected.InvokeAsync(Selected);
      Status = DiagStatus.quickadd;
      StateHasChanged();
    }

    public async Task FocusSaveButton()
    {
      await this.Screen.Jsh.FocusElement(SavebuttonId);
    }

    /// <summary>
    /// The footer arrow always moves downward.
    /// </summary>
    private async Task GoNext(Microsoft.AspNetCore.Components.Web.MouseEventArgs e)
    {
      NextEntityUp = false;
      await GoNextExe();
    }

    /// <summary>
    /// With unsaved changes the user is asked first. Yes calls Save and leaves IsOk false, so this
    /// method does not hide the dialog; any move then comes from Save and CommitChanges. No
    /// discards the edits. On a move, NextEntity (and NextEntityUp set by the caller) stay set
    /// after HideDialog for whoever reads them.
    /// </summary>
    private async Task GoNextExe()
    {
      bool IsOk = true;
      if (HasBeenChanged)
      {
        IsOk = false;
        if ((await Screen.ShowMessageBoxWithResult(Screen.Locate("Zmeny"), Screen.Locate("UlozitZmeny")+"?", MyMessagebox.MessageBoxButtons.yesno)) == MyMessagebox.MessageBoxResults.yes)
        {
          await Save();
        }
        else { IsOk = true; }


      }
      if (IsOk)
      {
        NextEntity = true;
        HideDialog();
      }
    }

    public bool IsOpen { get; private set; }


    public int? SelectedTab { get; set; }

    /// <summary>
    /// Shift+Enter works only in detail mode. It focuses the dialog element, then closes when
    /// nothing changed (marking NextEntity when updates keep the dialog open) or saves otherwise.
    /// Arrow keys first go to Screen.CheckGridKeyDown; only an unhandled key on an existing record
    /// with a parent grid, with next-entry enabled and approved by CheckDialogKeyDown, moves to the
    /// neighbouring record.
    /// </summary>
    private async Task KeyDown(Microsoft.AspNetCore.Components.Web.KeyboardEventArgs args)
    {
      if (Status == DiagStatus.detail && args.ShiftKey && args.Key == "Enter")
      {
        await this.Screen.Jsh.FocusElement(Dialog?.Id);
        if (NoChanges) { if (!UpdateAndClose) { NextEntity = true; }; HideDialog(); }
        else { await Save(); };
      }
      else if (args.Key == "ArrowDown" || args.Key == "ArrowUp")
      {
        if (!await this.Screen.CheckGridKeyDown(Dialog?.MyDialogId, null))
        {
          if (!IsNew && HasGrid && !HideNextEntry) 
          {
            if (this.Screen.CheckDialogKeyDown(Dialog?.MyDialogId))
            {
              if (args.Key == "ArrowUp") { NextEntityUp = true; }
              if (args.Key == "ArrowDown") { NextEntityUp = false; }
              await GoNextExe();
            }
          }
        }
      }
    }

    /// <summary>
    /// True only for an independent ILogItem entity (worked out in SetContext) while HideLog is
    /// off.
    /// </summary>
    public bool ShowLog
    {
      get
      {
        if (!IsLogItem) { return false; }
        if (HideLog) { return false; }
        return true;
      }
    }

    private object[] ParamsArray { get; set; }

    private bool DeleteDisabled
    {
      get
      {
        if (Setting == null) { return true; }
        return !Setting.CanDelete;
      }
    }
    /// <summary>
    /// EntityString is JSON passed up by MyValidationSummary. After the user confirms, the edit
    /// copy is overwritten from it, and the model goes to ValueHasChanged as NewOriginalValue,
    /// which syncs the baseline and the grids too. Then the concurrency messages for this entity
    /// are removed.
    /// </summary>
    private async Task ReloadClick(string EntityString)
    {
      if ((await Screen.ShowMessageBoxWithResult("Reload", Screen.Locate("ZaznamBudeZnovuNacten"), MyMessagebox.MessageBoxButtons.yesno)) == MyMessagebox.MessageBoxResults.yes)
      {
        JObject joTypeOrigin = JObject.Parse(EntityString);
        BlazorFunctions.UpdateObjectWithJObject(joTypeOrigin, EditContext.Model);
        ValueHasChanged(true, EditContext.Model);
        Screen.RemoveValidationMessages(EntityName, nameof(ResultError.Source.ConcurrencyException));
      }
    }

    /// <summary>
    /// Set by ShowDialog and cleared by OnAfterRenderAsync once Props exists, so the final reveal
    /// runs only once per opening.
    /// </summary>
    public bool DialogToShow { get; set; }

    /// <summary>
    /// Any exception, including the caption and item checks below, ends in the catch, which hides
    /// the progress bar and shows the error. The order matters: per-opening flags are reset, the
    /// setting is loaded, and the edit copy is built before Status becomes detail, because
    /// rendering the detail form needs EditContext.
    /// </summary>
    public async Task ShowDialog(string caption, object originalValue, object[] p_paramsArray, bool p_ReadOnly, EventCallback<MyQuickAddItem> newCallBack)
    {
      try
      {

        // Replaces EditScreen with a new instance of its runtime type, which needs a parameterless
        // constructor; a null EditScreen raises NullReferenceException into the catch.
        this.EditScreen = Activator.CreateInstance(this.EditScreen.GetType());

        ActiveDialogSet = false;
        ChangesCommited = false;
        NextEntity = false;
        HasBeenDeleted = false;
        ParamsArray = p_paramsArray;
        SetNewForQuickAdd = newCallBack;
        ShowTimeTicks = DateTimeOffset.UtcNow.Ticks;

        if (string.IsNullOrEmpty(caption))
        {
          throw new Exception("Dialog caption is missing");
        }
        DialogTitle = caption;

        OriginalValue = originalValue ?? throw new Exception("Item to edit is missing");

        HasGrid = Screen.GetGrids(originalValue).Any();

        // The item must derive from ApiDataBase, or the cast throws into the catch.
        IsNew = ((ApiDataBase)OriginalValue).IsNew;

        Screen.ShowProgressbar(Screen.Locate("Nacitani"));

        // Set so that quick-add outside clicks are ignored while the dialog is opening;
        // OnAfterRenderAsync clears it.
        QuickAddOutSideClicked = true;

        // Reset before the setting loads so the previous opening's state cannot carry over.
        HasBeenChanged = false;

        ReadOnly = p_ReadOnly;

        await LoadEntitySetting(p_ReadOnly);
        await SetContext();

        Screen.HideProgressbar();

        // A new record starts as changed so that Save is enabled at once.
        if (ItemId == "new")
        {
          HasBeenChanged = true;
          if (Setting?.CanInsert == false)
          {
            Screen.ShowMessageBox("Error", Screen.Locate("AccessDenied"));
          }
        }

        // If the dialog is already in detail mode, it is rendered hidden once so the next render
        // builds MyDialog again for the new item.
        if (Status == DiagStatus.detail)
        {
          Status = DiagStatus.hidden;
          StateHasChanged();
        }

        Props = null;
        Status = DiagStatus.detail;
        // Stays true until OnAfterRenderAsync has decided on quick-add mode, so the detail dialog
        // is not shown before that.
        IsHidden = true;
        IsOpen = true;
        DialogToShow = true;
        StateHasChanged();
        // Gives the render a moment before focus is moved through JS interop.
        await Task.Delay(100);

        if (ItemId == "new")
        {
          await Screen.Jsh.FocusNextInput(null);
        }
        else
        {
          await this.Screen.Jsh.FocusElement(Dialog?.Id);
        }
      }
      catch (Exception e)
      {
        Screen.HideProgressbar();
        Screen.ShowError(e);
      }
    }

    /// <summary>
    /// Runs after every render. Once Props exists after ShowDialog it decides quick-add
    /// availability and mode, reveals the dialog and shows any warnings the original entity
    /// carries.
    /// </summary>
    protected override async Task OnAfterRenderAsync(bool firstRender)
    {
      if (Dialog != null && !ActiveDialogSet)
      {
        ActiveDialogSet = true;
        Screen.SetActiveDialog(this);
      }
      if (DialogToShow)
      {
        if (Props != null)
        {
          DialogToShow = false;

          // Only settings with SerialNumber above -1 count. For example, two settings with -1 and
          // 0 count as available because of the 0.
          if ((Props.Where(e => e.SerialNumber > -1).Any()) && Setting != null)
          {
            QuickAddavailable = true;
          }
          else
          {
            QuickAddavailable = false;
          }
          if(Screen.HWT) { QuickAddavailable = false; }
          if (Setting?.CanInsert == false) { QuickAddavailable = false; }

          if(QuickAddavailable )
          {
            QuickAddEnabled = Setting.QuickAddEnabled;
          } else { QuickAddEnabled = false; }


          // New records open straight in quick-add mode when that mode is enabled; existing
          // records stay in detail mode.
          if (ItemId == "new" && QuickAddEnabled)
          {

            Selected = new MySelectedSettings(Screen, EditContext.Model);
            await SetSelected.InvokeAsync(Selected);
            Status = DiagStatus.quickadd;

          }

          IsHidden = false;
          QuickAddOutSideClicked = false;


          StateHasChanged();
          // For EntityChange originals, the warnings are read first, WarningString is then
          // cleared, and the warnings are shown under the original's type name.
          if (OriginalValue != null)
          {
            EntityChange en = OriginalValue as EntityChange;
            if (en != null) 
            { 
              if(Screen != null) 
                    { 
                      Dictionary<string,string[]> warr = en.GetWarrnings();
                      en.WarningString = null; 
                      await Screen.ShowValidationMessage(OriginalValue.GetType().Name, warr); 
                    } 
            }
          }
        }
      }
    }

    /// <summary>
    /// Leaves read-only mode only once; the setting is loaded again without the forced permission
    /// limits, and the dialog is re-rendered.
    /// </summary>
    public async Task EditValue()
    {
      if (ReadOnly == true)
      {
        ReadOnly = false;
        await RefreshEntitySettings(false);
      }
    }

    /// <summary>
    /// Opens the setting editor on this entity's Setting, passing QuickAddavailable and a save
    /// flag. The flag is true only when the dialog hides after commit and neither close
    /// confirmation nor edit-next is disabled. A new record switches to quick-add when the edited
    /// setting now enables it.
    /// </summary>
    public async Task OpenDialogSettings()
    { 
      try
      {
        if (this.Setting == null) { throw new MyException("Entity setting is missing"); }
        bool save = HideDialogAfterCommit && !CloseConfirmDisabled && !HideEditNext;
        await Screen.OpenEdit(this.Setting, "MyEditDialogSettings",null, new object[] { QuickAddavailable, save});
        if (this.Setting.QuickAddEnabled && QuickAddavailable &&  IsNew) { SwitchToQuick(); }
        
      }
      catch (Exception e)
      {
        Screen.ShowError(e);
      }
    }



    /// <summary>
    /// The parameter name hides the ReadOnly property; only the argument decides whether
    /// permissions are cut.
    /// </summary>
    public async Task RefreshEntitySettings(bool ReadOnly)
    {
      await LoadEntitySetting(ReadOnly);
      RenderDialog();
    }

    /// <summary>
    /// Queries EntitySetting by the original's type name and keeps the first result, or null.
    /// Read-only mode turns off delete, insert and update on the loaded object. If the load throws,
    /// the error is shown and Setting keeps its earlier value.
    /// </summary>
    private async Task LoadEntitySetting(bool ReadOnly)
    {
      try
      {
        ParamsHelper paramsHelper = ParamsHelper.CreateQueryParams(nameof(EntitySetting));
        paramsHelper.AddValue("EntityName", this.OriginalValue.GetType().Name);
        Setting = (await Screen.LoadDataAsync<EntitySetting>(paramsHelper, true)).FirstOrDefault();
        if (Setting != null &&  ReadOnly)
        {
          Setting.CanDelete = false;
          Setting.CanInsert = false;
          Setting.CanUpdate = false;
        }
      }
      catch (Exception e)
      {
        Screen.ShowError(e);
      }
    }

    /// <summary>
    /// Makes a shallow copy: a new instance of the original's type, needing a parameterless
    /// constructor, gets every public property value. The copy becomes the EditContext model with
    /// data-annotation validation. Tracked changes are cleared so the copy starts equal to
    /// OriginalValue, then OnShown and OnShownWithParam receive the copy.
    /// </summary>
    private async Task SetContext()
    {
      object Ent = Activator.CreateInstance(OriginalValue.GetType());

      PropertyInfo[] props = OriginalValue.GetType().GetProperties();

      IsLogItem = false;
      if (Ent is ILogItem log)
      {
        if (log.IsDependent == false)
        {
          IsLogItem = true;
        }
      }


      foreach (var prop in props)
      {
        try
        {
          // A property without a setter, or one whose accessor fails, throws; the exception is
          // wrapped with the property name so the failing member can be seen.
          prop.SetValue(Ent, prop.GetValue(OriginalValue, null), null);
        }
        catch(Exception e)
        {
          throw new Exception("Property: "+prop.Name,e);
        }
      }

      EditContext = new(Ent);
      EditContext.EnableDataAnnotationsValidation(this.ServiceProvider);

      MessageStore = new ValidationMessageStore(EditContext);
      EditContext.OnValidationRequested -= EditContext_OnValidationRequested;
      EditContext.OnValidationRequested += EditContext_OnValidationRequested;
      EditContext.OnFieldChanged -= EditContext_OnFieldChanged;
      EditContext.OnFieldChanged += EditContext_OnFieldChanged;
      EditContext.OnValidationStateChanged -= EditContext_OnValidationStateChanged;
      EditContext.OnValidationStateChanged += EditContext_OnValidationStateChanged;

      // Change tracking must start empty for each new copy, or earlier edits would keep
      // HasBeenChanged set.
      PropertyChangedValues = new Dictionary<string, object>();

      await OnShown.InvokeAsync(EditContext.Model);

      await OnShownWithParam.InvokeAsync(new OpenArgs { ItemToEdit = EditContext.Model, ParamsArray = ParamsArray, EditDialog = this });
    }

    /// <summary>
    /// Queues a render with Status briefly set to hidden, then one with the old Status, to rebuild
    /// the current view. A hidden dialog is left untouched.
    /// </summary>
    public void RenderDialog()
    {
      DiagStatus oldstatus = Status;
      if (!(Status == DiagStatus.hidden))
      {
        Status = DiagStatus.hidden;
        StateHasChanged();
        Status = oldstatus;
        StateHasChanged();
      }
    }

    /// <summary>
    /// Changes are measured against OriginalValue with CompareEntity, not from
    /// PropertyChangedValues. Yes saves with closing set, so NextEntity is not set; when
    /// HideDialogAfterCommit is false the dialog is hidden here, because CommitChanges would only
    /// refresh it. A cancel result keeps the dialog open; any other answer discards the edits and
    /// hides.
    /// </summary>
    public async Task CloseDialog()
    {
      if (!CloseConfirmDisabled)
      {
        bool HasChangesFromOriginal = !GlobalFunctions.CompareEntity(OriginalValue, EditContext.Model);
        if (HasChangesFromOriginal)
        {
          MyMessagebox.MessageBoxResults res = await this.Screen.ShowMessageBoxWithResult(Screen.Locate("Zmeny"), Screen.Locate("UlozitZmeny") + "?", MyMessagebox.MessageBoxButtons.yesno, true);
          if (res == MyMessagebox.MessageBoxResults.yes)
          {
            await this.Save(true);
            if (!HideDialogAfterCommit) { HideDialog(); }
          }
          else
          {
            if (res == MyMessagebox.MessageBoxResults.cancel) { return; }
            HideDialog();
          }
        }
        else { HideDialog(); }
      }
      else HideDialog();
    }

    /// <summary>
    /// Validation messages are removed first, because EntityName comes from EditContext, which is
    /// cleared below. Dialog is set to null so the next MyDialog reports itself again through
    /// OnShown.
    /// </summary>
    public void HideDialog()
    {
      try
      {
        Screen.RemoveValidationMessages(EntityName);

        Status = DiagStatus.hidden;
        ShowTimeTicks = null;
        Screen.SetActiveDialog(null);
        if (EditContext != null)
        {
          EditContext.OnFieldChanged -= EditContext_OnFieldChanged;
          EditContext = null;
        }
        StateHasChanged();
        IsOpen = false;
        Dialog = null;
      }
      catch (Exception e)
      {
        Screen.ShowError(e);
      }
    }

    /// <summary>
    /// While true, EditContext_OnFieldChanged still tracks changes but does not raise
    /// OnEditContextChanged.
    /// </summary>
    bool ChangesSuppressor { get; set; } = false;
    /// <summary>
    /// Checks every model property against the tracked value without recording it, then calls
    /// NotifyFieldChanged for each difference; that runs EditContext_OnFieldChanged, which records
    /// the change. The local HasBeenChanged hides the property, which is reached through this. With
    /// SuppressChangeEvent, those notifications do not reach OnEditContextChanged.
    /// </summary>
    public bool ValueHasChanged(bool SuppressChangeEvent = false, object NewOriginalValue = null)
    {

      bool HasBeenChanged = false;
      ChangesSuppressor = false;
      if (EditContext != null)
      {
        List<PropertyInfo> propertyInfos = EditContext.Model.GetType().GetProperties().Select(e => e).ToList();
        if (SuppressChangeEvent) { ChangesSuppressor = true; }
        foreach (PropertyInfo prop in propertyInfos)
        {
          if (HasPropertyValueChanged(prop.Name, false))
          {
            EditContext.NotifyFieldChanged(new FieldIdentifier(EditContext.Model, prop.Name));
            HasBeenChanged = true;
          }
        }
      }
      ChangesSuppressor = false;
      if (!this.HasBeenChanged && HasBeenChanged)
      { this.HasBeenChanged = true; }

      // A new baseline is synced into OriginalValue, the dialog is re-rendered and the value is
      // added to every grid for that type name; the local result is then set to false, so the call
      // returns false.
      if (NewOriginalValue != null)
      {
        GlobalFunctions.SyncEntity(NewOriginalValue, OriginalValue);
        RenderDialog();
        foreach (MyGrid grid in Screen.GetGridExe(NewOriginalValue.GetType().Name))
        {
          grid.AddItemsObjects(new List<object> { NewOriginalValue });
        }
        HasBeenChanged = false;
      }

      if (this.HasBeenChanged) { StateHasChanged(); }

      return HasBeenChanged;
    }

    /// <summary>
    /// Keeps a second confirmation from opening while one is pending, and blocks the prompt while
    /// the dialog is opening.
    /// </summary>
    private bool QuickAddOutSideClicked { get; set; } = false;

    /// <summary>
    /// Asks only in quick-add mode; Yes hides the dialog, and any answer allows the next outside
    /// click to ask again.
    /// </summary>
    public async void QuickAddOutSide(string Title)
    {
      if (Status == DiagStatus.quickadd && !QuickAddOutSideClicked)
      {
        QuickAddOutSideClicked = true;
        try
        {
          var res = await Screen.ShowMessageBoxWithResult(Title, Screen.Locate("QuitEditing"),MyMessagebox.MessageBoxButtons.yesno);
          if (res == MyMessagebox.MessageBoxResults.yes)
          {
            HideDialog();
          }
          QuickAddOutSideClicked = false;
        }
        catch (Exception e)
        {
          Screen.ShowError(e);
        }
      }
    }

    /// <summary>
    /// Registration rules: null throws, and settings of type none are ignored. A setting without
    /// PropertyName is kept only when SerialNumber is above 0 and no entry has the same StringValue
    /// and SerialNumber. One with a PropertyName is kept only if that property is not yet listed,
    /// so the first one wins. The list is created even for a rejected setting, which lets
    /// OnAfterRenderAsync continue.
    /// </summary>
    public void AddQuickAddSetting(MyQuickAddSetting setting)
    {
      if(setting == null) { throw new ArgumentNullException(nameof(setting)); }
      if(Props == null) { Props = new List<MyQuickAddSetting>(); }
      if (this.IsEditable && setting.TypeSetting != MyQuickAddSetting.SettingType.none)
      {
        if(setting.PropertyName == null)
        {
          if (setting.SerialNumber>0)
          {
            if(!Props.Where(e=> e.StringValue == setting.StringValue && e.SerialNumber == setting.SerialNumber).Any())
            {
              Props.Add(setting);
            }
          }
        }
        else
        {
          if (!Props.Where(e => e.PropertyName == setting.PropertyName).Any())
          {
            Props.Add(setting);
          }
        }
      }
    }

    [CascadingParameter(Name = "Screen")]
    public MyScreenData Screen { get; set; }

    public string Name { get; set; }
    [Parameter]
    public object EditScreen { get; set; }

    /// <summary>
    /// Name follows the runtime type name of EditScreen whenever the parameters are set.
    /// </summary>
    protected override void OnParametersSet()
    {
      base.OnParametersSet();
      if (EditScreen != null)
      {
        if (EditScreen.GetType().Name != Name)
        {
          Name = EditScreen.GetType().Name;
        }
      }
    }

    [Parameter]
    public string DialogTitle { get; set; }

    [Parameter]
    public WidthType Width { get; set; }

    [Parameter]
    public HeightType Height { get; set; }


    public bool IsHidden = true;

    /// <summary>
    /// Passed to MyDialog so the detail dialog stacks above content with a lower value.
    /// </summary>
    public int Zindex { get; set; } = 1050;

    public void Render() => StateHasChanged();

    /// <summary>
    /// A per-instance GUID so that FocusSaveButton can find this dialog's Save button through JS
    /// interop.
    /// </summary>
    private string SavebuttonId { get; set; } = Guid.NewGuid().ToString();


    [Parameter]
    public RenderFragment<MyScreenData> DialogContent { get; set; }
    [Parameter]
    public RenderFragment<MyScreenData> AddedButtons { get; set; }
    [Parameter]
    public EventCallback<FieldChangedEventArgs> OnEditContextChanged { get; set; }

    [Parameter]
    public EventCallback OnDeleteCompleted { get; set; }

    [Parameter]
    public EventCallback<object> OnShown { get; set; }

    [Parameter]
    public EventCallback<OpenArgs> OnShownWithParam { get; set; }

    [Parameter]
    public EventCallback<MySelectedSettings> SetSelected { get; set; }

    [Parameter]
    public EventCallback<MyEditDialog> SubmitChanges { get; set; }


    [Parameter]
    public bool HideDelete { get; set; } = false;

    [Parameter]
    public bool NotConfirmDelete { get; set; }

    public bool IsEditable
    {
      get { return true; }
    }

    /// <summary>
    /// Registers with the screen for the component's lifetime; Dispose removes it. A failure is
    /// shown, not thrown.
    /// </summary>
    protected override void OnInitialized()
    {
      try
      {
        Screen.AddDialog(this);
      }
      catch (Exception e)
      {
        Screen.ShowError(e);

      }
      base.OnInitialized();
    }

    /// <summary>
    /// Starts true, is decided again in OnAfterRenderAsync for each opening, and SwitchToQuick sets
    /// it.
    /// </summary>
    private bool QuickAddEnabled = true;
    /// <summary>
    /// Runs for every field notification. Only a real change raises OnEditContextChanged (unless
    /// suppressed), clears that field's messages and shows its validation again. HasBeenChanged
    /// then follows whether any property still differs, so typing a value and then restoring the
    /// original clears it.
    /// </summary>
    private async void EditContext_OnFieldChanged(object sender, FieldChangedEventArgs e)
    {
      try
      {
        bool HasChanged;
        if (HasPropertyValueChanged(e.FieldIdentifier.FieldName))
        {
          if (!ChangesSuppressor)
          {
            await OnEditContextChanged.InvokeAsync(e);
          }
          MessageStore.Clear(e.FieldIdentifier);
          Screen.RemoveValidationMessages(e.FieldIdentifier.Model.GetType().Name, e.FieldIdentifier.FieldName);
          ShowValidation(e.FieldIdentifier.FieldName);
        }

        HasChanged = PropertyChangedValues.Any();
        if (HasBeenChanged != HasChanged)
        {
          HasBeenChanged = HasChanged;
          StateHasChanged();
        }
      }
      catch (Exception ex)
      {
        Screen.ShowError(ex);
      }
    }


    /// <summary>
    /// Maps a property name to its current value for each property that differs from OriginalValue;
    /// an empty map means no changes.
    /// </summary>
    Dictionary<string, object> PropertyChangedValues = new Dictionary<string, object>();


    /// <summary>
    /// Compares the model value with the last recorded value, or with the original if none is
    /// recorded. Example with original Name "A": typing "B" records B and returns true; typing "A"
    /// again differs from B, so it returns true, and the entry is removed because it equals the
    /// original. An unknown property name raises NullReferenceException.
    /// </summary>
    public bool HasPropertyValueChanged(string PropertyName, bool ProcessChange = true)
    {
      if (PropertyName == null) { throw new ArgumentNullException(nameof(PropertyName)); }
      object oldvalue =
          OriginalValue
                  .GetType()
                  .GetProperty(PropertyName)
                  .GetValue(OriginalValue);

      object nwvalue = oldvalue;
      if (PropertyChangedValues.ContainsKey(PropertyName)) { nwvalue = PropertyChangedValues[PropertyName]; }
      object newvalue = EditContext.Model.GetType()
        .GetProperty(PropertyName)
        .GetValue(EditContext.Model);
      bool HasChanged = GlobalFunctions.ValueHasChanged(nwvalue, newvalue);

      if (HasChanged && ProcessChange)
      {
        if (PropertyChangedValues.ContainsKey(PropertyName)) { PropertyChangedValues.Remove(PropertyName); }
        if (GlobalFunctions.ValueHasChanged(oldvalue, newvalue))
        {
          PropertyChangedValues.Add(PropertyName, newvalue);
        }
      }
      return HasChanged;
    }


    /// <summary>
    /// Messages in MessageStore are cleared before each full validation pass.
    /// </summary>
    private void EditContext_OnValidationRequested(object sender, ValidationRequestedEventArgs e)
    {
      try
      {
        MessageStore.Clear();
      }
      catch (Exception ex)
      {
        Screen.ShowError(ex)
          ;
      }
    }

    /// <summary>
    /// A null name means every property of the model. Only fields that have messages go into the
    /// dictionary, and it is passed even when empty.
    /// </summary>
    private async void ShowValidation(string PropertyName)
    {
      try
      {
        if (EditContext != null)
        {
          List<string> FieldNames = new List<string>();
          Dictionary<string, string[]> VMs = new Dictionary<string, string[]>();

          if (PropertyName != null)
          {
            FieldNames.Add(PropertyName);
          }
          else
          {
            FieldNames = EditContext.Model.GetType().GetProperties().Select(p => p.Name).ToList();
          }

          foreach (string fname in FieldNames)
          {
            var vms = EditContext.GetValidationMessages(new FieldIdentifier(EditContext.Model, fname));
            if (vms.Any())
            {
              VMs.Add(fname, vms.ToArray());
            }
          }

          await Screen.ShowValidationMessage(EntityName, VMs);
        }
      }
      catch (Exception e)
      {
        Screen.ShowError(e);
      }
    }

    /// <summary>
    /// Any change in validation state shows the messages of all fields again.
    /// </summary>
    private void EditContext_OnValidationStateChanged(object sender, ValidationStateChangedEventArgs e)
    {
      ShowValidation(null);
    }

    /// <summary>
    /// Type name of the edit copy; null after HideDialog, which is why HideDialog removes messages
    /// before it clears EditContext.
    /// </summary>
    public string EntityName
    {
      get
      {
        if (EditContext != null)
        {
          return EditContext.Model.GetType().Name;
        }
        return null;
      }
    }

    public bool Validate()
    {
      if (EditContext == null) { throw new Exception("Edit context is missing"); }
      return EditContext.Validate();
    }

    /// <summary>
    /// Reset at the start of CommitChanges and DeleteItem. Save and AddDetail read it after
    /// SubmitChanges to know whether the handler committed.
    /// </summary>
    public bool ChangesCommited { get; private set; }



    /// <summary>
    /// Left set after the dialog hides, so a caller can tell whether to move on to the next or
    /// previous record.
    /// </summary>
    public bool NextEntityUp { get; private set; }
    public bool NextEntity { get; private set; }
    public bool HasBeenDeleted { get; private set; }

    public object[] CloseParamArray { get; set; }

    public bool CanDelete
    {
      get
      {
        if (Setting == null) { return false; }
        return Setting.CanDelete;
      }
    }

    public bool HasButtons
    {
      get
      {
        if (Dialog != null) { return Dialog.HasButtons; }
        return false;
      }
    }

    /// <summary>
    /// The close-and-add flow applies only when quick-add mode is off, the original is new, the
    /// dialog hides after commit and SetNewForQuickAdd has a delegate; then Setting.CloseAndAdd
    /// decides, and false is used without a Setting. An original that is not an ApiDataBase makes
    /// the cast throw.
    /// </summary>
    public bool IsQuickAdd
    {
      get
      {
        ApiDataBase apiDataBase = (ApiDataBase)this.OriginalValue;
        if((apiDataBase != null) && !QuickAddEnabled)
        {
          if (apiDataBase.IsNew && HideDialogAfterCommit )
          {
            if (SetNewForQuickAdd.HasDelegate)
            {
              return Setting?.CloseAndAdd ?? false;
            }
          }
        }
        return false;
      }
    }

    public bool IsNewEntity
    {
      get
      {
        return IsNew;
      }
    }

    /// <summary>
    /// In the close-and-add flow the save runs through AddDetail, which then resets the form for
    /// the next record.
    /// </summary>
    public async Task Save(bool closing = false)
    {
      if (IsQuickAdd)
      {
        await AddDetail(null);
      }
      else
      {
        // When the setting keeps the dialog open after update, saving also marks the next record
        // to be opened; a save made while closing, or one that is refused, does not.
        if (!UpdateAndClose && !closing)
        {
          NextEntity = true;
        }
        await SubmitChanges.InvokeAsync(this);
        if (!ChangesCommited) { NextEntity = false; }
      }
    }
    /// <summary>
    /// T must match the model's type, or the cast throws into the catch. The result is
    /// ChangesCommited; any exception shows the error and returns false.
    /// </summary>
    public async Task<bool> CommitChanges<T>(object[] p_CloseParamArray = null) where T : ApiDataBase, new()
    {
      ChangesCommited = false;
      CloseParamArray = p_CloseParamArray;
      try
      {

        // Bulk mode copies each selected row into a new T with Id "new", applies the chosen
        // columns from Selected.Value, and submits them all at once.
        if (Status == DiagStatus.selected)
        {
          List<T> list = new List<T>();
          foreach (object item in Selected.Items.ToList())
          {
            T it = new T();
            foreach (var prop in item.GetType().GetProperties())
            {
              prop.SetValue(it, prop.GetValue(item, null), null);
            }
            it.Id = "new";
            foreach (string col in Selected.ColumnsToChange)
            {
              // Every column in ColumnsToChange must exist on both Selected.Value and T, or
              // GetProperty returns null and the exception ends in the catch.
              object value = (Selected.Value).GetType().GetProperty(col).GetValue((Selected.Value));
              it.GetType().GetProperty(col).SetValue(it, value);
            }
            list.Add(it);
          }
          Screen.RemoveValidationMessages(typeof(T).Name);
          await Screen.SubmitAllChanges<T>(list);
          this.HideDialog();
          HasBeenChanged = false;
          ChangesCommited = true;
        }
        else
        {
          // check main validation
          if (Validate())
          {
            // A failed Validate returns false without submitting; the field messages come from the
            // validation handlers.
            T newitem = await Screen.SubmitChanges<T>((T)EditContext?.Model);
            // Only a detail-mode, non-quick-add save syncs the server result into OriginalValue
            // and marks the form clean, then hides or refreshes. In quick-add the commit is only
            // flagged, and AddDetail prepares the next record.
            if (Status == DiagStatus.detail && !IsQuickAdd)
            {
              GlobalFunctions.SyncEntity(newitem, OriginalValue);
              HasBeenChanged = false;
              ChangesCommited = true;
              if (HideDialogAfterCommit)
              {
                HideDialog();
              } else
              {
                await Refresh();
              }
            }
            ChangesCommited = true;
          }
        }
      }
      catch (Exception e)
      {
        Screen.ShowError(e);
        ChangesCommited = false;
      }

      return ChangesCommited;
    }


    /// <summary>
    /// Builds a new copy from OriginalValue, which CommitChanges has just synced, so tracked
    /// changes reset. The hidden render in between rebuilds the form around the new EditContext.
    /// </summary>
    public async Task Refresh()
    {
      Screen.RemoveValidationMessages(EntityName);
      Status = DiagStatus.hidden;
      StateHasChanged();
      await SetContext();
      Status = DiagStatus.detail;
      StateHasChanged();    
    }

    /// <summary>
    /// NotConfirmDelete skips the prompt, which otherwise shows the entity's Summary. The flags are
    /// set and the dialog hides only when Screen.DeleteEntity reports success, and
    /// OnDeleteCompleted is raised after the dialog is hidden.
    /// </summary>
    public async Task DeleteItem()
    {
      try
      {

        ChangesCommited = false;
        HasBeenDeleted = false;
        bool del = false;
        if (NotConfirmDelete) { del = true; }
        else
        {
          ApiDataBase apiDataBase = (ApiDataBase)EditContext.Model;
          if ((await Screen.ShowMessageBoxWithResult("OdstranitPolozku", Convert.ToString(apiDataBase.Summary), MyMessagebox.MessageBoxButtons.yesno)) == MyMessagebox.MessageBoxResults.yes)
          {
            del = true;
          }
        }
        if (del)
        {
          if (await Screen.DeleteEntity(EditContext.Model))
          {
            ChangesCommited = true;
            HasBeenDeleted = true;
            HideDialog();
            await OnDeleteCompleted.InvokeAsync();
          }
        }
      }
      catch (Exception e)
      {
        Screen.ShowError(e);
      }
    }

    /// <summary>
    /// Switches from quick-add to the full dialog on the same EditContext, so the values entered so
    /// far carry over.
    /// </summary>
    public void OpenDetail(IEnumerable<MyQuickAddSetting> Props)
    {
      try
      {
        Status = DiagStatus.detail;
      }
      catch (Exception e)
      {
        Screen.ShowError(e);
      }
    }

    /// <summary>
    /// Switches to the bulk view drawn from Selected.
    /// </summary>
    public void OpenSelected(string menuItem)
    {
      try
      {

        Status = DiagStatus.selected;
      }
      catch (Exception e)
      {
        Screen.ShowError(e);
      }
    }


    /// <summary>
    /// Here res means failure. When validation passes, SubmitChanges runs and the result comes from
    /// ChangesCommited. On success the next record is seeded: with CloseAndAddClone the model is
    /// synced into OriginalValue with the Id property name passed along; otherwise the parent fills
    /// a MyQuickAddItem and a non-null NewItem is synced in. SetContext then builds a new copy,
    /// marked changed so Save stays enabled.
    /// </summary>
    public async Task AddDetail(IEnumerable<MyQuickAddSetting> Props)
    {
      try
      {
        // validate temp object
        bool res = !Validate();
        if (!res)
        {
          await SubmitChanges.InvokeAsync(this);
          res = !ChangesCommited;
        }
        if (!res)
        {
          Status = DiagStatus.hidden;
          StateHasChanged();
          if (!this.QuickAddEnabled) // when quickAdd is disabled, animation is not visible
          {
            await Task.Delay(100);
          }
          if (Setting?.CloseAndAddClone ?? false)
          {
            MyScreenData.SyncEntity(this.EditContext.Model, this.OriginalValue, new List<string> { nameof(ApiDataBase.Id) });
          }
          else
          {
            MyQuickAddItem nwqi = new MyQuickAddItem();
            await SetNewForQuickAdd.InvokeAsync(nwqi);
            if (nwqi?.NewItem != null)
            {
              MyScreenData.SyncEntity(nwqi.NewItem, this.OriginalValue, null);
            }
          }

          await SetContext();
          HasBeenChanged = true;
          if (QuickAddEnabled)
          {
            Status = DiagStatus.quickadd;
          }
          else
          {
            Status = DiagStatus.detail;
          }
          StateHasChanged();
          // Waits for the re-render before focus moves to the first input of the new record.
          await Task.Delay(300);
          await Screen.Jsh.FocusNextInput(null);

        }
        else
        {
          // On failure the full dialog is shown so the field errors are visible, and the messages
          // are pushed after a short delay.
          Status = DiagStatus.detail;
          StateHasChanged();
          await Task.Delay(500);
          Screen.ShowValidationMessage(EntityName);
        }
      }
      catch (Exception e)
      {
        Screen.ShowError(e);
      }
    }



    /// <summary>
    /// The row is described by its value in the first column of ColumnsToShow; a null value there
    /// throws NullReferenceException into the catch. After removal the selection is rebuilt from
    /// the screen and passed to the parent again.
    /// </summary>
    private async Task DeleteSelected(object val)
    {
      try
      {
        if (val == null) { throw new Exception("Value is missing"); }
        MySelectedColumn col = Selected.ColumnsToShow.First();
        string text = val.GetType().GetProperty(col.PropertyName).GetValue(val).ToString();
        if ((await Screen.ShowMessageBoxWithResult("Odstranit", Screen.Locate("OdstranitPolozku") + "<br>" + text, MyMessagebox.MessageBoxButtons.yesno)) == MyMessagebox.MessageBoxResults.yes)
        {
          Screen.RemoveSelected(val);
          Selected = new MySelectedSettings(Screen, EditContext.Model);
          await SetSelected.InvokeAsync(Selected);
        }
      }
      catch (Exception e)
      {
        Screen.ShowError(e);
      }
    }




    /// <summary>
    /// Detaches all three EditContext handlers and removes the dialog from the screen, so a
    /// disposed dialog gets no more events.
    /// </summary>
    void IDisposable.Dispose()
    {
      if (EditContext != null)
      {
        EditContext.OnValidationStateChanged -= EditContext_OnValidationStateChanged;
        EditContext.OnFieldChanged -= EditContext_OnFieldChanged;
        EditContext.OnValidationRequested -= EditContext_OnValidationRequested;
        EditContext = null;
        MessageStore = null;
      }
      Screen?.RemoveDialog(this);
      GC.SuppressFinalize(this);
    }

    private ValidationMessageStore MessageStore;
    private EditContext EditContext;
    public void RequestCompleted(ApiWorkerRequest request)
    {
    }

    /// <summary>
    /// The render tree is built by hand; each sequence number is a fixed constant, and it must stay
    /// the same for the same node across renders. Detail and selected modes wrap content in
    /// MyDialog, which reports itself through OnShown; quick-add renders only an EditForm around
    /// MyQuickAdd.
    /// </summary>
    protected override void BuildRenderTree(RenderTreeBuilder builder)
    {
      if (Status == DiagStatus.detail)
      {
        builder.OpenComponent<MyDialog>(0);
        builder.AddComponentParameter(1, "Title", DialogTitle);
        builder.AddComponentParameter(2, "OnCloseClick", EventCallback.Factory.Create<MouseEventArgs>(this, new Func<Task>(CloseDialog)));
        builder.AddComponentParameter(3, "Width", Width);
        builder.AddComponentParameter(4, "Height", Height);
        builder.AddComponentParameter(5, "OnShown", EventCallback.Factory.Create<MyDialog>(this, (MyDialog did) => { Dialog = did; }));
        builder.AddComponentParameter(6, "Hidden", IsHidden);
        builder.AddComponentParameter(7, "Zindex", Zindex);
        builder.AddComponentParameter(8, "OnKeyDown", EventCallback.Factory.Create<KeyboardEventArgs>(this, new Func<KeyboardEventArgs, Task>(KeyDown)));
        builder.AddComponentParameter(9, "IsActive", IsActive);
        builder.AddComponentParameter(10, "IsActiveChanged", EventCallback.Factory.Create<bool>(this, (bool value) => { IsActive = value; }));
        builder.AddAttribute(11, "DialogContent", (RenderFragment)(contentBuilder =>
        {
          contentBuilder.OpenComponent<MyValidationSummary>(12);
          contentBuilder.AddComponentParameter(13, "ReloadClick", EventCallback.Factory.Create<string>(this, new Func<string, Task>(ReloadClick)));
          contentBuilder.CloseComponent();
          contentBuilder.OpenComponent<EditForm>(15);
          // EditContext must be non-null here; SetContext and AddDetail build it before Status
          // becomes detail.
          contentBuilder.AddComponentParameter(16, "EditContext", EditContext);
          contentBuilder.AddAttribute(17, "ChildContent", (RenderFragment<EditContext>)(formContext => formBuilder =>
          {
            formBuilder.AddContent(18, DialogContent(Screen));
          }));
          contentBuilder.CloseComponent();
          contentBuilder.OpenElement(20, "div");
          contentBuilder.AddAttribute(21, "hidden");
          contentBuilder.OpenComponent<MyInputBox>(22);
          contentBuilder.CloseComponent();
          contentBuilder.CloseElement();
        }));
        builder.AddAttribute(23, "LeftFooter", (RenderFragment)(footerBuilder =>
        {
          // The footer icons appear only when next-entry and close confirmation are both enabled;
          // the cog also needs HideDialogAfterCommit and a Setting whose EntityName is not
          // "EntitySetting".
          if (!HideNextEntry && !CloseConfirmDisabled)
          {
            footerBuilder.OpenElement(24, "div");
            footerBuilder.AddAttribute(25, "class", "d-flex flex-row");
            footerBuilder.AddAttribute(26, "style", "margin-left:-5px;");
            if (Setting?.EntityName != "EntitySetting" && HideDialogAfterCommit)
            {
              footerBuilder.OpenComponent<MyTooltip>(27);
              footerBuilder.AddComponentParameter(28, "Tooltip", "NastaveniChovaniDialogu");
              footerBuilder.AddAttribute(29, "Content", (RenderFragment<MyScreenData>)(context => iconBuilder =>
              {
                iconBuilder.OpenElement(30, "span");
                iconBuilder.AddAttribute(31, "class", "oi oi-cog");
                iconBuilder.AddAttribute(32, "aria-hidden", "true");
                iconBuilder.AddAttribute(33, "style", "margin-top:3px;margin-left:2px;opacity:60%;cursor:pointer;");
                iconBuilder.AddAttribute(34, "onclick", EventCallback.Factory.Create<MouseEventArgs>(this, new Func<Task>(OpenDialogSettings)));
                iconBuilder.CloseElement();
              }));
              footerBuilder.CloseComponent();
            }
            if (!IsNew && HasGrid)
            {
              footerBuilder.OpenComponent<MyTooltip>(35);
              footerBuilder.AddComponentParameter(36, "Tooltip", "DalsiZaznam");
              footerBuilder.AddAttribute(37, "Content", (RenderFragment<MyScreenData>)(context => iconBuilder =>
              {
                iconBuilder.OpenElement(38, "span");
                iconBuilder.AddAttribute(39, "class", "oi oi-arrow-thick-bottom");
                iconBuilder.AddAttribute(40, "aria-hidden", "true");
                iconBuilder.AddAttribute(41, "style", "margin-top:3px;margin-left:2px;opacity:60%;cursor:pointer;");
                iconBuilder.AddAttribute(42, "onclick", EventCallback.Factory.Create<MouseEventArgs>(this, new Func<MouseEventArgs, Task>(GoNext)));
                iconBuilder.CloseElement();
              }));
              footerBuilder.CloseComponent();
            }
            footerBuilder.CloseElement();
          }
        }));
        builder.AddAttribute(43, "Buttons", (RenderFragment)(buttonsBuilder =>
        {
          if (AddedButtons != null)
          {
            buttonsBuilder.AddContent(44, AddedButtons(Screen));
          }
          // Buttons are drawn only while an EditContext exists; Log and Delete also require a
          // saved record.
          if (ItemId != null)
          {
            if (ItemId != "new" && ShowLog)
            {
              buttonsBuilder.OpenComponent<MyButton>(45);
              buttonsBuilder.AddComponentParameter(46, "Title", "Log");
              buttonsBuilder.AddComponentParameter(47, "Image", "clock");
              buttonsBuilder.AddComponentParameter(48, "OnClick", EventCallback.Factory.Create<string>(this, new Func<Task>(async () => { await Screen.ShowLogScreen(OriginalValue); })));
              buttonsBuilder.AddComponentParameter(49, "ToolTip", "Změny záznamu");
              buttonsBuilder.CloseComponent();
            }
            if (ReadOnly == true && !HideEditButton)
            {
              buttonsBuilder.OpenComponent<MyButton>(50);
              buttonsBuilder.AddComponentParameter(51, "Title", "Upravit");
              buttonsBuilder.AddComponentParameter(52, "Image", "pencil");
              buttonsBuilder.AddComponentParameter(53, "OnClick", EventCallback.Factory.Create<string>(this, new Func<Task>(async () => { await EditValue(); })));
              buttonsBuilder.AddComponentParameter(54, "ToolTip", "Otevřít editaci");
              buttonsBuilder.CloseComponent();
            }
            if (ItemId != "new" && !HideDelete)
            {
              buttonsBuilder.OpenComponent<MyButton>(55);
              buttonsBuilder.AddComponentParameter(56, "Title", "Odstranit");
              buttonsBuilder.AddComponentParameter(57, "Image", "trash");
              buttonsBuilder.AddComponentParameter(58, "OnClick", EventCallback.Factory.Create<string>(this, new Func<Task>(DeleteItem)));
              buttonsBuilder.AddComponentParameter(59, "IsDisabled", DeleteDisabled);
              buttonsBuilder.AddComponentParameter(60, "ToolTip", "Odstranit záznam");
              buttonsBuilder.CloseComponent();
            }
            // The Save button keeps the per-instance Id so that FocusSaveButton can reach it, and
            // it is disabled while NoChanges holds.
            buttonsBuilder.OpenComponent<MyButton>(61);
            buttonsBuilder.AddComponentParameter(62, "Id", SavebuttonId);
            buttonsBuilder.AddComponentParameter(63, "Title", "Ulozit");
            buttonsBuilder.AddComponentParameter(64, "ImageColor", SaveColor);
            buttonsBuilder.AddComponentParameter(65, "Image", "cloud-upload");
            buttonsBuilder.AddComponentParameter(66, "OnClick", EventCallback.Factory.Create<string>(this, new Func<Task>(async () => { await Save(); })));
            buttonsBuilder.AddComponentParameter(67, "IsDisabled", NoChanges);
            buttonsBuilder.AddComponentParameter(68, "TabIndex", 0);
            buttonsBuilder.AddComponentParameter(69, "ToolTip", "Uložit (Shift+Enter)");
            buttonsBuilder.CloseComponent();
          }
        }));
        builder.CloseComponent();
      }
      else if (Status == DiagStatus.quickadd)
      {
        builder.OpenComponent<EditForm>(70);
        builder.AddComponentParameter(71, "EditContext", EditContext);
        builder.AddAttribute(72, "ChildContent", (RenderFragment<EditContext>)(formContext => formBuilder =>
        {
          formBuilder.OpenComponent<MyQuickAdd>(73);
          formBuilder.AddComponentParameter(74, "Title", DialogTitle);
          formBuilder.AddComponentParameter(75, "Props", (IEnumerable<MyQuickAddSetting>)Props);
          formBuilder.AddComponentParameter(76, "OnCloseClick", EventCallback.Factory.Create(this, new Action(HideDialog)));
          formBuilder.AddComponentParameter(77, "OnDetailClick", EventCallback.Factory.Create<IEnumerable<MyQuickAddSetting>>(this, new Action<IEnumerable<MyQuickAddSetting>>(OpenDetail)));
          formBuilder.AddComponentParameter(78, "OnAddClick", EventCallback.Factory.Create<IEnumerable<MyQuickAddSetting>>(this, new Func<IEnumerable<MyQuickAddSetting>, Task>(AddDetail)));
          formBuilder.AddComponentParameter(79, "OnSelectedClick", EventCallback.Factory.Create<string>(this, new Action<string>(OpenSelected)));
          formBuilder.AddComponentParameter(80, "HasSelected", HasSelected);
          formBuilder.AddComponentParameter(81, "OutSideClick", EventCallback.Factory.Create<string>(this, new Action<string>(QuickAddOutSide)));
          formBuilder.CloseComponent();
        }));
        builder.CloseComponent();
      }
      else if (Status == DiagStatus.selected)
      {
        builder.OpenComponent<MyDialog>(82);
        builder.AddComponentParameter(83, "Title", DialogTitle);
        builder.AddComponentParameter(84, "OnCloseClick", EventCallback.Factory.Create<MouseEventArgs>(this, new Action(HideDialog)));
        builder.AddComponentParameter(85, "OnShown", EventCallback.Factory.Create<MyDialog>(this, (MyDialog did) => { Dialog = did; }));
        builder.AddAttribute(86, "DialogContent", (RenderFragment)(contentBuilder =>
        {
          contentBuilder.OpenElement(87, "h5");
          contentBuilder.AddContent(88, Selected.Summary);
          contentBuilder.CloseElement();
          contentBuilder.OpenComponent<MySelectedGrid>(90);
          contentBuilder.AddComponentParameter(91, "ShowRemove", true);
          contentBuilder.AddComponentParameter(92, "DeleteSelectedClick", EventCallback.Factory.Create<object>(this, new Func<object, Task>(DeleteSelected)));
          contentBuilder.AddComponentParameter(93, "ItemDefs", Selected.ColumnsToShow);
          contentBuilder.AddComponentParameter(94, "Items", Selected.Items);
          contentBuilder.CloseComponent();
        }));
        builder.AddAttribute(95, "Buttons", (RenderFragment)(buttonsBuilder =>
        {
          buttonsBuilder.OpenComponent<MyButton>(96);
          buttonsBuilder.AddComponentParameter(97, "Title", "Pridat");
          buttonsBuilder.AddComponentParameter(98, "Image", "plus");
          // The bulk Add button raises SubmitChanges without awaiting it; the handler is expected
          // to call CommitChanges, whose selected branch submits every row.
          buttonsBuilder.AddComponentParameter(99, "OnClick", EventCallback.Factory.Create<string>(this, new Action(() => { SubmitChanges.InvokeAsync(this); })));
          buttonsBuilder.CloseComponent();
        }));
        builder.CloseComponent();
      }
    }
  }
}
