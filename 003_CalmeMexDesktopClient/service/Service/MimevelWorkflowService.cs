/*
 * Reads and writes the server's workflow data: models, the user's own requests, new template
 * requests and the administrators' tasks. Each call builds a new service client from the shared
 * context's URI and session token at that moment, so a token set by a later logon is picked up
 * without rebuilding this service. The load methods replace Models and Instances with new lists
 * rather than merging into them.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using CalmeMex.Desktop.Service.ServiceProvider;
using CalmeMex.Model.Common.V2Api;

namespace CalmeMex.Desktop.Service
{
    public class WorkflowModel
    {
        /// <summary>
        /// The model id sent with every new application template request.
        /// </summary>
        public const int NewApplicationTemplate = 1000;

        public int WorkflowModelId { get; set; }
        public string Name { get; set; }
    }

    /// <summary>
    /// A user's request travelling through a workflow, such as asking for a new application
    /// template.
    /// </summary>
    public class WorkflowInstance
    {
        public int WorkflowInstanceId { get; set; }
        public int WorkflowModelId { get; set; }
        public string RequestedBy { get; set; }
        public DateTime Created { get; set; }
        public string Status { get; set; }
        public string ApplicationName { get; set; }
        public string Url { get; set; }
        public string Comments { get; set; }
    }

    public class MimevelWorkflowService
    {
        private readonly DesktopUserContext _context;

        public MimevelWorkflowService(DesktopUserContext context, string provider)
        {
            _context = context;
            Provider = provider;
        }

        public string Provider { get; }

        public List<WorkflowModel> Models { get; private set; } = new List<WorkflowModel>();

        public List<WorkflowInstance> Instances { get; private set; } = new List<WorkflowInstance>();

        private MimevelServiceClient Client => new MimevelServiceClient(_context.ServiceUri, _context.SessionToken);

        public async Task LoadWorkflowModelsAsync(List<int> workflowModelIds, bool includeSteps)
        {
            var models = await Client.GetAsync<List<WorkflowModel>>("workflow/models").ConfigureAwait(false);
            // The server returns every model, and only those whose ids are in the given list are
            // kept, so an empty list leaves Models empty.
            Models = models.Where(m => workflowModelIds.Contains(m.WorkflowModelId)).ToList();
        }

        public async Task LoadUserWorkflowInstancesAsync()
        {
            Instances = await Client.GetAsync<List<WorkflowInstance>>("workflow/instances").ConfigureAwait(false);
        }

        /// <summary>
        /// Asks the administrators for a template for an application that has none.
        /// </summary>
        public async Task<ApiBaseResponse> RequestNewTemplateAsync(string applicationName, string url, string comments)
        {
            // Only the model id, name, URL and comments are filled in; the instance id, requester,
            // creation time and status go out with their default values.
            var response = await Client.PostAsync<ApiBaseResponse>("workflow/instances", new WorkflowInstance
            {
                WorkflowModelId = WorkflowModel.NewApplicationTemplate,
                ApplicationName = applicationName,
                Url = url,
                Comments = comments
            }).ConfigureAwait(false);
            // Reloads the user's requests so Instances includes the new one; this also runs when
            // the response reports failure, but an exception from the post skips it.
            await LoadUserWorkflowInstancesAsync().ConfigureAwait(false);
            return response;
        }

        /// <summary>
        /// The open requests of every user, for administrators.
        /// </summary>
        public Task<List<WorkflowInstance>> GetAdminTasksAsync()
        {
            return Client.GetAsync<List<WorkflowInstance>>("workflow/tasks");
        }

        public Task<ApiBaseResponse> CompleteTaskAsync(int workflowInstanceId, string status)
        {
            // Sends only the instance id and the new status text, and the response tells whether
            // the server accepted them.
            return Client.PostAsync<ApiBaseResponse>("workflow/tasks/complete", new { WorkflowInstanceId = workflowInstanceId, Status = status });
        }
    }
}
