/*
 * Takes a PodaniCreator passed to OnShown and loads the settings record that matches its
 * TypPodani. It then fills Param with defaults and an EnumId, which comes from the correction
 * header, the main header or the settings default. PodaniExe writes the chosen EnumId back,
 * serializes the creator to JSON and submits it as a blob with Param's parameter string. OnShown
 * must run before SendExe or PodaniExe, since both rely on creator.
 */
using PridaTra;
using BraviVan.Models;
using Microsoft.AspNetCore.Components;
using System.ComponentModel.DataAnnotations;
using System.Text;
using off = PridaTra.GlobalFunctions.BlazorEnum;
using static PridaTra.GlobalFunctions;
using print = Append.Blazor.Printing.IPrintingService;
using Newtonsoft.Json;

namespace BraviVan.Components
{
	public partial class CreatePodaniDialog
	{
		[CascadingParameter(Name = "Screen")]
		public MyScreenData Screen { get; set; }
		private PodaniSettings Settings;
		private bool DisablePodani => !Screen.Token.CurrentUser.HasPermission("LightSwitchApplication:Podani");
        ParamsHelper DruhCombo = ParamsHelper.CreateComboParams<ApiData>(new PodaniSettingsQuery());
        ParamsHelper TestCombo = ParamsHelper.CreateComboEnumParams(PridaTra.GlobalFunctions.BlazorEnum.AnoNe);
        ParamsHelper Param = new NewPodaniQuery();
        PodaniCreator creator;
		public async Task OnShown(object[] paramArray)
		{
			try
			{
				creator = (PodaniCreator)paramArray[0];
				// The combo asks for druh rows of this TypPodani, while the settings query below
				// sets GetDruh to false.
				DruhCombo.AddValue("GetDruh", true);
                DruhCombo.AddValue("TypPodani", creator.TypPodani);

                PodaniSettingsQuery q = new PodaniSettingsQuery();
                q.AddValue("TypPodani", creator.TypPodani);
				q.AddValue("GetDruh", false);
                // Only the first row is used, and its Summary holds the PodaniSettings JSON.
                var settings = (await Screen.LoadDataAsync<ApiData>(q)).FirstOrDefault();
				if (settings == null)
				{
					throw new Exception("Settings missing");
				}
				else
				{
					Settings = JsonConvert.DeserializeObject<PodaniSettings>(settings.Summary);
				}
				Param.AddValue("Testovaci", "0");
				Param.AddValue("Email", Screen.Token.Email);
				Param.AddValue("Poznamka", "");

                // For a correction, EnumId comes from CorrectionHeader with no settings fallback,
                // and the return skips the main header path.
                if (creator.PodaniKOprave != null)
                {
                    DruhCombo.AddValue("DruhKOprave", creator.PodaniKOprave.DruhEnumId);
                    Param.AddValue("EnumId", creator.CorrectionHeader.EnumId?.ToString());
                    return;
                }

                int? enumId = creator.Header.EnumId;
                // With a null header EnumId and a DefualtEnumId of 3, Param gets "3".
                if (enumId == null) enumId = Settings.DefualtEnumId;
				Param.AddValue("EnumId", enumId?.ToString());
            }
			catch (Exception err) { Screen.ShowError(err, false); }
		}
		public async Task SendExe()
		{
			// Sending takes the same path as saving, with only this flag added.
			creator.Odeslat = true;
			await PodaniExe();
		}
		public async Task PodaniExe()
		{
			try
			{
                if (creator.PodaniKOprave != null)
                {
                    creator.CorrectionHeader.EnumId = Param.GetInt("EnumId");
                }
				else
				{
					creator.Header.EnumId = Param.GetInt("EnumId");
				}

				if(creator.EntityId!=null)
				{
					// EIPN and ENPN hold the names of the two parameters added below.
					Param.AddValue("EIPN", "EntityToRefresh");
					Param.AddValue("ENPN", "EntityName");
					Param.AddValue("EntityToRefresh", creator.EntityId);
                    Param.AddValue("EntityName", creator.EntityName);
                }

                // Serialization comes after the EnumId write-back, so the JSON carries the chosen
                // value.
                string json = JsonConvert.SerializeObject(creator);

				BlobFile q = new BlobFile()
				{
					ParamString = Param.CreateParamString(),
					TypeOfBlob = BlobFile.BlobType.SubmissionSubmitFormData,
					EntityId = Screen.Token.CurrentUser.UserId,
					FileContent = Encoding.UTF8.GetBytes(json),
					FileName = "GOV_Submission.json"
				};

                BlobFile blobFile = await Screen.SubmitChanges(q, "Ukladani");
				// The dialog closes before the task results are shown.
				Screen.CloseDialog(this, MyScreenDialog.DiagResult.none, null);
                if (Screen.ShowTaskResults(blobFile)!= MyScreenData.ExecTaskResult.Error)
				{
                    Screen.ShowAddedRequest(blobFile, creator.WaitForIt);
				}
            }
			catch (Exception err) { Screen.ShowError(err, false); }
		}
	}
}
