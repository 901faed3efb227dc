/*
 * Drives periodic callbacks from one timer that fires every second. Callers register a handler
 * with an interval in ticks and an optional number of runs. Each tick counts every interval down
 * and starts due handlers on thread-pool tasks, skipping any handler whose previous task is still
 * running, so one handler never runs twice at once. The registration map and the running-task map
 * are shared between callers and timer threads and are touched only under the lock on
 * m_RegisteredCallbacks.
 */
using Braretix.Emulator.Device.Rest;
using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using System.Timers;

namespace Braretix.Emulator.Device.DeviceEmulators
{
    public class TimeService : EmulatorService
    {
        /// <summary>
        /// Per-handler state: Interval is the period in one-second ticks, CurrentInterval counts
        /// down to the next run, and Count is the runs left, with int.MaxValue meaning unlimited.
        /// </summary>
        class TargetInfo
        {
            public EventHandler Callback { get; set; }
            public int Interval { get; set; }
            public int Count { get; set; }
            public int CurrentInterval { get; set; }
        }

        private Timer m_MainTimer = new Timer( 1000 );
        private Dictionary<EventHandler, TargetInfo> m_RegisteredCallbacks = new Dictionary<EventHandler, TargetInfo>();
        /// <summary>
        /// Task last started for each handler; an entry stays until a later tick sees it finished,
        /// which is what blocks overlapping runs.
        /// </summary>
        private Dictionary<EventHandler, Task> m_TickTasks = new Dictionary<EventHandler, Task>();

        public TimeService( DeviceEmulator emulator ) : base( emulator )
        {
            m_MainTimer.Elapsed += OnMainTimerElapsed;
        }

        protected override void InternalStart()
        {
            m_MainTimer.Start();
        }

        protected override void InternalStop()
        {
            m_MainTimer.Stop();
        }

        public void RegisterForTimeIntervalNotification( EventHandler callback )
        {
            RegisterForTimeIntervalNotification( callback, 1, int.MaxValue );
        }


        public void RegisterForTimeIntervalNotification( EventHandler callback, int interval )
        {
            RegisterForTimeIntervalNotification( callback, interval, int.MaxValue );
        }

        /// <summary>
        /// Registering the same delegate again replaces its state and restarts its countdown, since
        /// the map is keyed by the delegate. The first run comes after interval ticks: with
        /// interval 3, the count goes 3 to 2 to 1, and the handler fires on the third tick.
        /// </summary>
        public void RegisterForTimeIntervalNotification( EventHandler callback, int interval, int count )
        {
            lock ( m_RegisteredCallbacks )
            {
                TargetInfo info = new TargetInfo()
                {
                    Callback = callback,
                    Interval = interval,
                    Count = count,
                    CurrentInterval = interval
                };

                m_RegisteredCallbacks[callback] = info;

                if ( LoggingProvider.TimerService.IsTraceEnabled )
                {
                    string countStr = ( count == int.MaxValue ? "infinitly" : String.Format( "for {0} time(s)", info.Count ) );
                    LoggingProvider.TimerService.Trace( String.Format( "{0} registered on timer service {1} each {2} second(s)", callback.Target, countStr, info.Interval ) );
                }
            }
        }

        public void UnregisterForTimeIntervalNotification( EventHandler callback )
        {
            lock ( m_RegisteredCallbacks )
            {
                if ( m_RegisteredCallbacks.ContainsKey( callback ) )
                {
                    m_RegisteredCallbacks.Remove( callback );

                    if ( LoggingProvider.TimerService.IsTraceEnabled )
                    {
                        LoggingProvider.TimerService.Trace( String.Format( "Callback {0} on {1} is removed from timer service", callback.Method.Name, callback.Target ) );
                    }
                }
            }
        }

        /// <summary>
        /// Removes every handler whose delegate target is this object; matches are collected first
        /// because a dictionary cannot change while it is enumerated. Tasks already started keep
        /// running.
        /// </summary>
        public void UnregisterObjectForTimeIntervalNotification( object target )
        {
            lock ( m_RegisteredCallbacks )
            {
                List<EventHandler> existingCallbacksToRemove = new List<EventHandler>();
                foreach ( var info in m_RegisteredCallbacks.Values )
                {
                    if ( info.Callback.Target == target )
                    {
                        existingCallbacksToRemove.Add( info.Callback );
                    }
                }

                foreach ( var callbackToRemove in existingCallbacksToRemove )
                {
                    m_RegisteredCallbacks.Remove( callbackToRemove );
                }

                if ( LoggingProvider.TimerService.IsTraceEnabled )
                {
                    LoggingProvider.TimerService.Trace( String.Format( "All target {0} callbacks are removed from timer service", target ) );
                }
            }
        }

        /// <summary>
        /// Timer events can overlap on thread-pool threads; m_TickTasks is read and changed here
        /// under the lock.
        /// </summary>
        private void OnMainTimerElapsed( object sender, ElapsedEventArgs e )
        {
            // This first pass drops finished tasks so their handlers can run again on this same
            // tick.
            lock ( m_RegisteredCallbacks )
            {
                var completedTasks = new List<EventHandler>();
                foreach ( var pair in m_TickTasks )
                {
                    if ( pair.Value.IsCompleted || pair.Value.IsFaulted )
                    {
                        completedTasks.Add( pair.Key );
                    }
                }

                foreach ( var item in completedTasks )
                {
                    m_TickTasks.Remove( item );
                }
            }

            lock ( m_RegisteredCallbacks )
            {
                var callbackToRemove = new List<EventHandler>();
                foreach ( var pair in m_RegisteredCallbacks )
                {
                    // While a handler's task is still running, its countdown is paused as well as
                    // its run.
                    if ( !m_TickTasks.ContainsKey( pair.Key ) )
                    {
                        // A value of 1 or less means this tick is its turn, so an interval of 1 or
                        // below fires every second.
                        if ( pair.Value.CurrentInterval > 1 )
                        {
                            pair.Value.CurrentInterval--;
                        }
                        else
                        {
                            pair.Value.CurrentInterval = pair.Value.Interval;

                            //Do bg job
                            m_TickTasks.Add( pair.Key, Task.Run( () =>
                            {
                                if ( LoggingProvider.TimerService.IsTraceEnabled )
                                {
                                    LoggingProvider.TimerService.Trace( String.Format( "Ticking {0} on {1}", pair.Value.Callback.Method.Name, pair.Value.Callback.Target ) );
                                }

                                pair.Value.Callback( this, e );
                            } ) );

                            //Callback count
                            if ( pair.Value.Count != int.MaxValue )
                            {
                                // Unlimited registrations are never decremented; for example, a
                                // count of 2 fires twice and is then removed.
                                pair.Value.Count--;
                            }

                            //Countdown?
                            if ( pair.Value.Count == 0 )
                            {
                                callbackToRemove.Add( pair.Key );
                            }
                        }
                    }
                }

                // Removal waits until after the loop because the dictionary cannot change while it
                // is being enumerated.
                foreach ( var callback in callbackToRemove )
                {
                    m_RegisteredCallbacks.Remove( callback );
                    LoggingProvider.TimerService.Trace( String.Format( "The callback {0} on {1} is automatically removed from timer service", callback.Method.Name, callback.Target ) );
                }
            }
        }
    }
}
