/*
 * Keeps one shared SignalR hub client per user so that the user's background worker requests can
 * be tracked live. Create reuses the static instance when the user id is unchanged and only
 * rebinds it to the new screen; otherwise it disposes the old one, fetches a worker token and
 * builds a new connection. The client listens to the screen's OnRequestChanged event to update
 * request grids, show completion dialogs and open or close the hub so that it stays connected only
 * while requests are pending. Incoming "workerMessage" calls are routed through ProcessMessage
 * into the worker cache. Errors are reported through the screen rather than thrown.
 */
#nullable disable
using PridaTra;
using BraviVan.Components;
using BraviVan.Models;
using Microsoft.AspNetCore.Http.Connections.Client;
using Microsoft.AspNetCore.SignalR.Client;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

namespace BraviVan.API
{
  public class WorkerHubClient : IAsyncDisposable
  {
    private readonly HubConnection HubConnection = null;
    private MyScreenData Screen { get; set; }
    private static WorkerHubClient Instance { get; set; }
    public bool IsConnected => ConnectionState == HubConnectionState.Connected;

    /// <summary>
    /// Set by the first failed Create; every later call then returns null without trying again.
    /// </summary>
    private static bool CreateFails = false;
    public static async Task<WorkerHubClient> Create(MyScreenData screenData)
    {
      if(CreateFails)
      {
        return null;
      }
      try
      {
        // When Instance is null the left side is null, so a screen with a non-null user id always
        // gets a new client.
        if(Instance?.Screen.Token.UserAzureId != screenData.Token.UserAzureId)
        {
          if(Instance != null)
          {
            await Instance.DisposeAsync();
          }
          string watoken = await RequestWAToken(screenData);
          Instance = new WorkerHubClient(screenData, watoken);
        }
        else
        {
          Instance.SetScreen(screenData);
        }
        return Instance;
      }
      catch(Exception ex)
      {
        CreateFails = true;
        screenData?.ShowError(ex, false);
      }
      return null;
    }
    private void SetScreen(MyScreenData screenData)
    {
      if(Screen != null)
      {
        Screen.OnRequestChanged -= Screen_OnRequestChanged;
      }
      // The previous screen is unsubscribed first, so the handler stays attached to at most one
      // screen.
      Screen = screenData ?? throw new ArgumentNullException(nameof(screenData));
      Screen.OnRequestChanged += Screen_OnRequestChanged;
    }
    public HubConnectionState ConnectionState => HubConnection?.State ?? HubConnectionState.Disconnected;
    public string ConnectionStateString => Screen.Locate(ConnectionState.ToString(), false, false);

    private WorkerHubClient(MyScreenData screenData, string watoken)
    {
      try
      {
        SetScreen(screenData);
        HubConnection = new HubConnectionBuilder()
          .WithUrl(DataSource.API.UriWorkerHub, options =>
          {
            // This lambda reads Screen on each connection attempt, so a screen rebound by
            // SetScreen supplies its own token. The two headers below are fixed when the builder
            // runs.
            options.AccessTokenProvider =
                () => Task.FromResult(Screen.Token.AccessToken);
            options.Headers.Add("iouserazureid", Screen.Token.UserAzureId);
            options.Headers.Add("watoken", watoken);
          })
          .Build();

        HubConnection.On<WorkerMessage>("workerMessage", (Message) =>
            {
              ProcessMessage(Message);
            });

        // The connection is opened here only when the cached user request count is above zero.
        // Otherwise it waits until Screen_OnRequestChanged calls Connect.
        if(Screen?.Token?.WorkerCache != null && Screen.Token.WorkerCache.UserRequestsCount > 0)
        {
          ConnectToHub();
        }
      }
      catch(Exception ex)
      {
        Screen.ShowError(ex, false);
      }
    }
    /// <summary>
    /// Being async void, this is fired without being awaited. Failures are shown on the screen and
    /// do not reach the constructor.
    /// </summary>
    private async void ConnectToHub()
    {
      try
      {
        if(!IsConnected)
        {
          await HubConnection.StartAsync();
          Screen.ScreenRender();
        }
      }
      catch(Exception ex)
      {
        Screen.ShowError(ex, false);
      }
    }
    private static async Task<string> RequestWAToken(MyScreenData Screen)
    {
      if(Screen == null)
      {
        throw new ArgumentNullException(nameof(Screen));
      }
      var requestData = ParamsHelper.CreateQueryParams(default(MyQueryParams));
      requestData.QueryNamespace = "IOWorkerHubAuthorize";
      var list = await Screen.LoadDataAsync<ApiData>(requestData, false, true);
      // This yields the Summary of the first returned row, or null when no rows come back.
      return list.FirstOrDefault()?.Summary;
    }

    private async void Screen_OnRequestChanged(object sender, RequestCompletedEventArgs e)
    {
      try
        {
        foreach(MyGrid grid in Screen.GetGridExe("ApiWorkerRequest"))
          {
          // A finished request is taken out of each grid; a pending one (None) is added.
          if(e.Request.Completed != ApiWorkerRequest.StatusEnum.None)
            {
            grid.RemoveItems(new List<string>() { e.Request.Id });
            }
          else
            {
            grid.AddItems(new List<ApiWorkerRequest>() { e.Request });
            }
          }
        // Keeps the hub open only while the user still has requests counted in the cache. For
        // example, a count of 0 with a live connection triggers Diconnect.
        if(Screen.Token.WorkerCache.UserRequestsCount > 0)
          {
          if(!IsConnected)
            {
            await Connect();
            }
          }
        else if(IsConnected)
          {
          await Diconnect();
          }

        if(e.Request.Completed != ApiWorkerRequest.StatusEnum.None)
          {
          // An open completion dialog is hidden first so that the reopened one shows this request.
          var dialog = Screen.GetScreenDialog("MyRequestCompletedDialog");
          if(dialog.IsOpen)
          {
            dialog.HideDialog();
          }

          await Screen.OpenDialog("MyRequestCompletedDialog", $"{Screen.Locate("RequestCompleted", false, false)} - {e.Request.Id}",
                  new object[] { true, e.Request }, true);

          // The handler is only acted on when the cache reports this request id as tracked for the
          // current top element.
          if (Screen.Token.WorkerCache.IsTrackedRequest(e.Request.Id, 
                          Screen.TopElement, out string handler))
            {
            Screen.TrackedRequestCompleted(e.Request, handler);
            }
          }
        }
      catch(Exception ex)
      {
        Screen.ShowError(ex, false);
      }
    }
    
    public async Task Connect()
    {
      try
      {
        if(IsConnected)
        {
          return;
        }
        await HubConnection.StartAsync();

      }
      catch(Exception ex)
      {
        Screen.ShowError(ex, false);
      }
    }
    public async Task Diconnect()
    {
      try
      {
        if(!IsConnected)
        {
          return;
        }
        await HubConnection.StopAsync();

      }
      catch(Exception ex)
      {
        Screen.ShowError(ex, false);
      }
    }
    private void ProcessMessage(WorkerMessage mess)
    {
      try
      {
        if(mess == null) { return; }
        if(mess.Message == null) { return; }
        if(mess.MessageType == "String")
        {
          Screen.ShowMessageBox("Message", mess.Message);
        }
        else if(mess.MessageType == "ApiWorkerRequest")
        {
          var message = JsonConvert.DeserializeObject<ApiWorkerRequest>(mess.Message);
          // An id that IsNullString reports as null-like is stored as a real null.
          if(GlobalFunctions.IsNullString(message.EntityId))
          {
            message.EntityId = null;
          }
          // The screen is told only when the cache's ProcessMessage returns a non-null result.
          if(Screen.Token.WorkerCache.ProcessMessage(message) != null)
          {
            Screen.WorkerRequestProcessed(message);
          }
        }
        else
        {
          // Any unknown type is thrown here and then caught below, so it surfaces as an error on
          // the screen.
          throw new NotImplementedException("Invalid messge type: " + mess.MessageType + ". "
              + "Supported: String, ApiWorkerRequest");
        }
      }
      catch(Exception ex)
      {
        Screen.ShowError(ex, false);
      }
    }

    public async ValueTask DisposeAsync()
    {
      if(Screen != null)
      {
        // Detaching stops a disposed client from still handling request changes raised by the
        // screen.
        Screen.OnRequestChanged -= Screen_OnRequestChanged;
      }
      await HubConnection.DisposeAsync();
      GC.SuppressFinalize(this);
    }
  }
}
