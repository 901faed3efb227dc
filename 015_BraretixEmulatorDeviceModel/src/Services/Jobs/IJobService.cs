namespace Braretix.Emulator.Device.Model.Services.Jobs
{
    /// <summary>
    /// Jobs service: the long requests (discoveries) run as jobs whose state is polled
    /// </summary>
    public interface IJobService
    {
        /// <summary>
        /// Gets a job, or null when the id is not known
        /// </summary>
        Job GetJob(string jobId);

        /// <summary>
        /// Cancels a job
        /// </summary>
        /// <returns>false when the id is not known</returns>
        bool CancelJob(string jobId);
    }

    /// <summary>
    /// State of a job
    /// </summary>
    public class Job
    {
        public string Id { get; set; }
        public string Type { get; set; }
        public int Progress { get; set; }
        public bool Cancelable { get; set; }
        public bool Running { get; set; }
    }
}
