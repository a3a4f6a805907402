using System.Threading.Tasks;

namespace CalmeMex.Model.Common.Extensions
{
    public static class TaskExtensions
    {
        /// <summary>
        /// Lets a task run on unobserved; its failure is observed so that it is not rethrown.
        /// </summary>
        public static void Forget(this Task task)
        {
            task.ContinueWith(t => t.Exception, TaskContinuationOptions.OnlyOnFaulted);
        }
    }
}
