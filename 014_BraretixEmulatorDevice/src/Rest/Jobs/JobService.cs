/*
 * Gives each job a sequential string ID from an interlocked counter, registers it with a
 * cancellation source, and runs its work on the thread pool. The returned Job is the same instance
 * the work updates, so callers poll its Progress and Running. However the work ends, the finally
 * block marks the job done at 100 percent. Entries are not removed here, so GetJob still finds
 * finished jobs.
 */
using Braretix.Emulator.Device.DeviceEmulators;
using Braretix.Emulator.Device.Model.Services.Jobs;
using System;
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;

namespace Braretix.Emulator.Device.Rest.Jobs
{
    /// <summary>
    /// Runs jobs on worker threads and keeps their state until the emulator stops
    /// </summary>
    public class JobService : EmulatorService, IJobService
    {
        private readonly Dictionary<string, Job> m_Jobs = new Dictionary<string, Job>();
        private readonly Dictionary<string, CancellationTokenSource> m_Cancellations = new Dictionary<string, CancellationTokenSource>();
        /// <summary>
        /// Incremented before use, so the first ID is "1".
        /// </summary>
        private int m_LastJobId;

        public JobService(DeviceEmulator emulator) : base(emulator)
        {
        }

        /// <summary>
        /// Starts a job; the work reports its progress on the job and ends when the token is canceled
        /// </summary>
        /// <returns>The job, running</returns>
        public Job StartJob(string type, Action<Job, CancellationToken> work)
        {
            var job = new Job { Id = Interlocked.Increment(ref m_LastJobId).ToString(), Type = type, Cancelable = true, Running = true };
            var cancellation = new CancellationTokenSource();
            // Both dictionaries are guarded by the m_Jobs lock.
            lock (m_Jobs)
            {
                m_Jobs[job.Id] = job;
                m_Cancellations[job.Id] = cancellation;
            }
            Task.Run(() =>
            {
                // A cancellation thrown by the work ends it quietly, while other exceptions are
                // logged; neither escapes the task.
                try
                {
                    work(job, cancellation.Token);
                }
                catch (OperationCanceledException)
                {
                }
                catch (Exception ex)
                {
                    Helper.Instance.DefaultLogger.Error($"Job {job.Id} ({job.Type}) failed", ex);
                }
                finally
                {
                    job.Progress = 100;
                    job.Running = false;
                }
            });
            // Returned before the work may have started, with Running already true.
            return job;
        }

        public Job GetJob(string jobId)
        {
            lock (m_Jobs)
            {
                return m_Jobs.TryGetValue(jobId, out Job job) ? job : null;
            }
        }

        public bool CancelJob(string jobId)
        {
            lock (m_Jobs)
            {
                if (!m_Cancellations.TryGetValue(jobId, out CancellationTokenSource cancellation))
                {
                    return false;
                }
                // Cancel only signals the token, so the job runs on until its work checks it. The
                // method also returns true for jobs that have already finished.
                cancellation.Cancel();
                return true;
            }
        }
    }
}
