#region Imports
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Threading.Tasks;
using System.Xml.Linq;
using Braretix.Emulator.Device.Configuration;
using Braretix.Emulator.Device.ControlEngine.StackBased.Instructions;
using Braretix.Emulator.Device.DeviceEmulators;
using Braretix.Emulator.Device.FileSystem;
using Braretix.Shared.Tools;
#endregion

namespace Braretix.Emulator.Device.ControlEngine.StackBased
{
    /// <summary>
    /// Implements the actual Bacnet Engine.
    /// </summary>
    public class StackBasedControlEngine : ControlEngine
    {
        #region Member Attributes

        /// <summary>
        /// Maps a memory element type number to the resource class that serves it; filled once in
        /// the constructor.
        /// </summary>
        private readonly Dictionary<int, Type> m_MemoryElementResourceTypeMappings = new Dictionary<int, Type> ();

        private readonly List<float> m_Stack =
            new List<float> ();
        
        private readonly List<Instruction> m_Instructions =
            new List<Instruction> ();

        /// <summary>
        /// Maps a byte offset within the program body to the position of that instruction in
        /// m_Instructions, so jump targets given as byte addresses can be resolved.
        /// </summary>
        private readonly Dictionary<int, int> m_InstructionAddresses =
            new Dictionary<int, int> ();

        /// <summary>
        /// Absent keys mean zero: WritePersistentValue removes an entry when zero is written and
        /// ReadPersistentValue returns 0 for missing keys.
        /// </summary>
        private readonly Dictionary<int, float> m_PersistentValues =
            new Dictionary<int, float> ();

        /// <summary>
        /// Holds indexes whose value was reset; each flag is reported once, then cleared by
        /// GetPersistentValueResetFlag.
        /// </summary>
        private readonly HashSet<int> m_PersistentValueResetFlags = 
            new HashSet<int> ();

        /// <summary>
        /// The resource properties the program wrote (WriteResourceProperty), by resource index and property.
        /// </summary>
        public Dictionary<Tuple<int, int>, float> ResourcePropertyValues { get; } = new Dictionary<Tuple<int, int>, float> ();

        /// <summary>
        /// Keyed first by memory element type, then by index; entries are created lazily on first
        /// read or write.
        /// </summary>
        private readonly Dictionary<int, Dictionary<int, IMemoryElementValue>> m_DeviceValues =
            new Dictionary<int, Dictionary<int, IMemoryElementValue>> ();

        private readonly SortedDictionary<int, float> m_DebugValues =
            new SortedDictionary<int, float> ();

        private Dictionary<int, Type> m_InstructionTypes;

        private int m_InstructionPointer;

        private bool m_NeedToWritePersistentValues = false;

        private Task m_CurrentRunningTask;

        private CancellationTokenSource m_TaskCancellationSource;

        private DateTime m_LastEndOfLoopTime;

        private int m_CurrentScanTime;

        private DateTime m_LastDebugWriteTime;

        #endregion

        #region Constructor

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="emulator"></param>
        protected StackBasedControlEngine (DeviceEmulator emulator)
            : base (emulator)
        {
            // Register all the instruction types.
            RegisterInstructionTypes ();

            // Initialize the memory element mapping
            InitializeMemoryElementSupport ();
        }


        /// <summary>
        /// Only types whose first SupportedEmulatorAttribute names this exact emulator type are
        /// mapped. A memory element claimed twice for the same emulator makes Dictionary.Add throw,
        /// so the constructor fails.
        /// </summary>
        private void InitializeMemoryElementSupport ()
        {
            foreach (Type type in Assembly.GetExecutingAssembly ().GetTypes ())
            {
                SupportedEmulatorAttribute[] attributes = (SupportedEmulatorAttribute[])type.GetCustomAttributes (typeof (SupportedEmulatorAttribute), true);
                if (attributes.Length <= 0 || attributes[0].SupportedEmulatorType != this.Emulator.GetType ())
                {
                    continue;
                }

                if (!type.IsDefined (typeof (MemoryElementSupportAttribute), true))
                {
                    continue;
                }
                foreach (object att in type.GetCustomAttributes (typeof (MemoryElementSupportAttribute), true))
                {
                    foreach (int me in ((MemoryElementSupportAttribute)att).MemoryElements)
                    {
                        m_MemoryElementResourceTypeMappings.Add (me, type);
                    }
                }
            }
        }


        #endregion

        #region ControlEngine Overrides

        protected override bool CanStart ()
        {
            // A program must be loaded and no run task may be active.
            return (m_CurrentRunningTask == null) && (m_Instructions.Count > 0);
        }

        protected override void InternalStart ()
        {
            LoggingProvider.Engine.Debug ("Starting stack based control engine");

            if (m_CurrentRunningTask == null)
            {
                m_TaskCancellationSource = new CancellationTokenSource ();

                // The token only prevents the task from starting if cancelled early; the loop in
                // Run checks the token itself at each instruction.
                m_CurrentRunningTask = Task.Run (() => this.Run (), m_TaskCancellationSource.Token);

                // Register for notification on the time service - to save the persistent values.
                var timeService = this.Emulator.GetService<TimeService> ();
                if (timeService != null)
                {
                    timeService.RegisterForTimeIntervalNotification(InternalTimerServiceCallback);
                    // Both callbacks run on the time service interval; the timer callback is
                    // documented as firing every second.
                    timeService.RegisterForTimeIntervalNotification (this.SavePersistentValuesTimeServiceCallback);
                }
            }
        }

        protected override void InternalStop ()
        {
            if (m_TaskCancellationSource != null)
            {
                LoggingProvider.Engine.Debug ("Stopping stack based control engine");
                m_TaskCancellationSource.Cancel ();

                try
                {
                    // Wait rethrows the task's cancellation or error wrapped in an
                    // AggregateException; both are caught so stopping always finishes the cleanup
                    // below.
                    m_CurrentRunningTask.Wait ();
                }
                catch (Exception e)
                {
                    if (e is AggregateException && (e as AggregateException).InnerException is TaskCanceledException)
                    {
                        LoggingProvider.Engine.Debug ($"Stack based control engine has been cancelled", e);
                    }
                    else
                    {
                        LoggingProvider.Engine.Error ("An error occurs while stopping stack based control engine", e);
                    }
                }

                // Unregister the time service notification.
                var timeService = this.Emulator.GetService<TimeService> ();
                if (timeService != null)
                {
                    timeService.UnregisterForTimeIntervalNotification(InternalTimerServiceCallback);
                    timeService.UnregisterForTimeIntervalNotification (this.SavePersistentValuesTimeServiceCallback);
                }

                // Resetting these to null makes CanStart true again and lets InternalStart create
                // a fresh task.
                m_TaskCancellationSource.Dispose ();
                m_TaskCancellationSource = null;
                m_CurrentRunningTask = null;
            }
        }

        /// <summary>
        /// Called every second to decrement the internal timers.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        protected virtual void InternalTimerServiceCallback(object sender, EventArgs e)
        {
            this.DecrementInternalTimers ();
        }

        /// <summary>
        /// Decrements the values of the internal timers.
        /// </summary>
        protected virtual void DecrementInternalTimers()
        {
            // Timers only exist once the program has read or written the timer memory element
            // type.
            lock (this.m_DeviceValues)
            {
                if (this.m_DeviceValues.ContainsKey (this.InternalTimerMemoryElementType))
                {
                    foreach (var timerElement in this.m_DeviceValues[this.InternalTimerMemoryElementType])
                    {
                        // Timers count down by one per callback and stop at zero, never going
                        // negative; a timer holding 0.5 drops to -0.5 once, then stays.
                        if (timerElement.Value.Value > 0)
                        {
                            timerElement.Value.Value--;
                        }
                    }
                }
            }
        }

        #endregion

        #region Loading & Execution

        /// <summary>
        /// Register all the instruction types using the Instruction attribute.
        /// </summary>
        private void RegisterInstructionTypes ()
        {
            m_InstructionTypes = new Dictionary<int, Type> ();
            foreach (Type type in this.GetType ().Assembly.GetTypes ())
            {
                if (!type.IsDefined (typeof (InstructionCodeAttribute), true))
                {
                    continue;
                }

                // Two types with the same instruction code make Add throw, and the constructor
                // fails.
                m_InstructionTypes.Add (
                    ((InstructionCodeAttribute)type.GetCustomAttributes (typeof (InstructionCodeAttribute), true)[0]).Code,
                    type);
            }
        }

        /// <summary>
        /// Loads the program from the file system.
        /// </summary>
        public override void LoadProgram()
        {
            // Load program .bin
            byte[] program = this.Emulator.GetService<FileSystemService> ().ReadFile ("bacnet/configuration/programs/program1.bin");
            LoadProgram (program);
        }

        /// <summary>
        /// Loads the specified program.
        /// </summary>
        /// <param name="filename"></param>
        public void LoadProgram (string filename)
        {
            using (var stream = new FileStream (filename, FileMode.Open, FileAccess.Read))
            {
                LoadProgram (stream);
            }
        }

        /// <summary>
        /// Loads the specified program.
        /// </summary>
        /// <param name="data"></param>
        public void LoadProgram (byte[] data)
        {
            using (MemoryStream stream = new MemoryStream (data))
            {
                this.LoadProgram (stream);
            }
        }

        /// <summary>
        /// Loads a program stream.
        /// </summary>
        /// <param name="stream"></param>
        public void LoadProgram (Stream stream)
        {
            // Clear
            m_InstructionAddresses.Clear ();
            // Everything is reset before parsing, so a load replaces the previous program and
            // drops its timers, debug values and device values.
            m_Instructions.Clear ();
            m_Stack.Clear ();
            m_InstructionPointer = 0;
            m_DebugValues.Clear ();
            m_DeviceValues.Clear ();

            // Persistent values are reloaded from file before the program header is read, on top
            // of whatever the dictionary already held.
            LoadPersistentValues ();

            // Let the subclass read the program header
            this.ReadProgramHeader (stream);

            // Parse instructions
            bool end = false;
            // Addresses are counted from the end of the header, so jump targets are relative to
            // the first instruction byte.
            int startPosition = (int)stream.Position;
            do
            {
                int address = (int)stream.Position - startPosition;
                int code = stream.ReadByte ();
                end = (code == -1);
                if (!end)
                {
                    // An opcode with no registered instruction type throws KeyNotFoundException
                    // and aborts the load part way through.
                    Instruction instruction = CreateInstruction (code, address);
                    // The address is recorded before ReadParameters advances the stream, so it is
                    // the offset of the opcode byte.
                    m_InstructionAddresses.Add (address, m_Instructions.Count);
                    m_Instructions.Add (instruction);

                    // Read its parameters
                    instruction.ReadParameters (stream);
                }
            } while (!end);

            // Raise our event
            this.OnProgramLoaded (EventArgs.Empty);
        }


        /// <summary>
        /// Subclasses may override to read the program header.
        /// </summary>
        /// <param name="stream"></param>
        protected virtual void ReadProgramHeader(Stream stream)
        {
        }

        /// <summary>
        /// Creates the instruction object to execute.
        /// </summary>
        /// <param name="code"></param>
        /// <param name="address"></param>
        /// <returns></returns>
        private Instruction CreateInstruction (int code, int address)
        {
            return (Instruction)Activator.CreateInstance (m_InstructionTypes[code], new object[]
            {
                this, address
            });
        }


        #endregion

        #region Parameter Reading

        /// <summary>
        /// Reads a parameter from the specified stream as a single value.
        /// </summary>
        /// <param name="stream"></param>
        /// <returns></returns>
        public float ReadSingleValueParameterFromStream (Stream stream)
        {
            byte[] buffer = new byte[4];
            // The return value of Read is not checked, so at the end of the stream the missing
            // bytes stay zero.
            stream.Read (buffer, 0, buffer.Length);
            return BinaryConverter.ToSingle (buffer, this.Endianness);
        }

        /// <summary>
        /// Reads a parameter from the specified stream as a int16 value.
        /// </summary>
        /// <param name="stream"></param>
        /// <returns></returns>
        public int ReadInt16ValueParameterFromStream (Stream stream)
        {
            byte[] buffer = new byte[2];
            stream.Read (buffer, 0, buffer.Length);
            return BinaryConverter.ToInt16 (buffer, this.Endianness);
        }
        /// <summary>
        /// Reads a parameter from the specified stream as a int32 value.
        /// </summary>
        /// <param name="stream"></param>
        /// <returns></returns>
        public int ReadInt32ValueParameterFromStream(Stream stream)
        {
            byte[] buffer = new byte[4];
            stream.Read(buffer, 0, buffer.Length);
            return BinaryConverter.ToInt32(buffer, this.Endianness);
        }

        /// <summary>
        /// Reads a stack pointer parameter from the specified stream.
        /// </summary>
        /// <param name="stream"></param>
        /// <returns></returns>
        public virtual int ReadStackPointerParameterFromStream (Stream stream)
        {
            byte[] buffer = new byte[this.StackPointerSize];
            stream.Read (buffer, 0, buffer.Length);

            // Only sizes 1 and 2 are handled; any other size is decoded as a 16-bit integer from
            // the first two bytes.
            if (this.StackPointerSize == 1)
            {
                return buffer[0];
            }
            else
            {
                return BinaryConverter.ToInt16 (buffer, Endianness);
            }
        }

        /// <summary>
        /// Reads a byte parameter from the specified stream.
        /// </summary>
        /// <param name="stream"></param>
        /// <returns></returns>
        public int ReadStackByteValueParameterFromStream (Stream stream)
        {
            byte[] buffer = new byte[1];
            stream.Read (buffer, 0, 1);
            return buffer[0];
        }

        /// <summary>
        /// Reads a parameter from the specified stream as an instruction pointer.
        /// </summary>
        /// <param name="stream"></param>
        /// <returns></returns>
        public int ReadInstructionPointerParameterFromStream(Stream stream)
        {
            byte[] buffer = new byte[this.InstructionPointerSize];
            stream.Read(buffer, 0, buffer.Length);

            // Sizes other than 2 are decoded as 32 bits, so the buffer must then be at least 4
            // bytes.
            if (this.InstructionPointerSize == 2)
            {
                // Reads int16.
                return BinaryConverter.ToInt16(buffer, Endianness);
            }
            
            // Reads int32.
            return BinaryConverter.ToInt32(buffer, Endianness);
        }

        /// <summary>
        /// Reads a parameter from the specified stream as a resource type and index.
        /// </summary>
        /// <param name="stream"></param>
        /// <returns></returns>
        public int ReadMemoryDeviceTypeParameterFromStream (Stream stream)
        {
            // The width comes from StackPointerSize, not MemoryDeviceTypeParameterSize, so both
            // must agree for the parameters to align.
            byte[] buffer = new byte[this.StackPointerSize];
            stream.Read (buffer, 0, buffer.Length);

            if (this.StackPointerSize == 1)
            {
                return buffer[0];
            }
            else
            {
                return BinaryConverter.ToInt16 (buffer, Endianness);
            }
        }
        #endregion

        #region Stack Manipulation

        /// <summary>
        /// Pushes a value on the stack
        /// </summary>
        /// <param name="value"></param>
        public void PushValueToStack (float value)
        {
            // Index 0 is the top of the stack; a push inserts there and shifts every other value
            // down by one.
            this.PushValueToStack (0, value);
        }

        /// <summary>
        /// Pushes a value on the stack
        /// </summary>
        /// <param name="index"></param>
        /// <param name="value"></param>
        public void PushValueToStack (int index, float value)
        {
            m_Stack.Insert (index, value);
        }

        public void SetValueOnStack (int index, float value)
        {
            this.SetValueOnStack (index, value, false);
        }

        public void SetValueOnStack (int index, float value, bool reverseReference)
        {
            if (reverseReference)
            {
                // With reverseReference the index counts from the bottom: with 5 values, index 0
                // addresses m_Stack[4].
                m_Stack[m_Stack.Count - 1 - index] = value;
            }
            else
            {
                m_Stack[index] = value;
            }
        }

        /// <summary>
        /// Pops a value from the top of the stack
        /// </summary>
        public float PopValueFromStack ()
        {
            return this.PopValueFromStack (0);
        }

        /// <summary>
        /// Removes a a given amount of values from the stack
        /// </summary>
        /// <param name="count">The number of values removed</param>
        public void RemoveValuesFromStack (int count)
        {
            // Removes the topmost count values; a count larger than the stack size throws.
            m_Stack.RemoveRange (0, count);
        }

        /// <summary>
        /// Pops a value from a given position in the stack.
        /// </summary>
        /// <param name="index"></param>
        /// <returns></returns>
        public float PopValueFromStack (int index)
        {
            float value = m_Stack[index];
            m_Stack.RemoveAt (index);
            return value;
        }

        /// <summary>
        /// Gets a value from a given stack position but does not remove it.
        /// </summary>
        /// <param name="index"></param>
        /// <returns></returns>
        public float GetValueFromStack (int index)
        {
            return this.GetValueFromStack (index, false);
        }

        public float GetValueFromStack (int index, bool reverseReference)
        {
            if (reverseReference)
            {
                return m_Stack[m_Stack.Count - 1 - index];
            }
            else
            {
                return m_Stack[index];
            }
        }

        #endregion

        #region Persistent Values

        /// <summary>
        /// Gets the value of a persistent variable.
        /// </summary>
        /// <param name="index"></param>
        /// <returns></returns>
        public float ReadPersistentValue (int index)
        {
            if (m_PersistentValues.ContainsKey (index))
            {
                return m_PersistentValues[index];
            }
            else
            {
                // A missing index reads as zero, which matches WritePersistentValue storing zero
                // as removal.
                return 0.0f;
            }
        }

        /// <summary>
        /// Writes the specified value to a persistent variable.
        /// </summary>
        /// <param name="index"></param>
        /// <param name="value"></param>
        public void WritePersistentValue (int index, float value)
        {
            lock (m_PersistentValues)
            {
                // Writing an unchanged value does not mark the file dirty, so a running program
                // does not cause a save on every scan.
                if (!m_PersistentValues.ContainsKey (index) || m_PersistentValues[index] != value)
                {
                    if (value == 0.0f)
                    {
                        m_PersistentValues.Remove (index);
                    }
                    else
                    {
                        m_PersistentValues[index] = value;
                    }

                    // Mark for writing.
                    m_NeedToWritePersistentValues = true;
                }
            }
        }

        /// <summary>
        /// Gets the persistent value reset flag.
        /// </summary>
        /// <param name="index"></param>
        /// <returns></returns>
        public float GetPersistentValueResetFlag (int index)
        {
            lock (m_PersistentValueResetFlags)
            {
                if (m_PersistentValueResetFlags.Contains (index))
                {
                    // Reading the flag clears it, so a reset is reported to the program only once
                    // per index.
                    m_PersistentValueResetFlags.Remove (index);
                    return 1.0f;
                }
                else
                {
                    return 0.0f;
                }
            }
        }

        /// <summary>
        /// The time service callback to save the persistent values.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        public void SavePersistentValuesTimeServiceCallback(object sender, EventArgs e)
        {
            if (this.m_NeedToWritePersistentValues)
            {
                this.SavePersistentValues ();

                // The flag is cleared after the save, so a write made during the save on another
                // thread can be lost until the next change.
                this.m_NeedToWritePersistentValues = false;
            }
        }


        public void SavePersistentValues ()
        {
            XDocument xDocument = new XDocument ();
            XElement root = new XElement ("PersistentValues");
            xDocument.Add (root);

            lock (m_PersistentValues)
            {
                foreach (var pair in m_PersistentValues)
                {
                    XElement persistentValue = new XElement ("PersistentValue");
                    root.Add (persistentValue);
                    persistentValue.Add (new XAttribute ("index", pair.Key));
                    persistentValue.Add (new XAttribute ("value", pair.Value));
                }
            }

            // The document is built while holding the lock but written outside it, so file I/O
            // does not block writers.
            MemoryStream stream = new MemoryStream ();
            xDocument.Save (stream);

            try
            {
                // A failed write is discarded, and the dirty flag is still cleared by the caller.
                this.Emulator.GetService<FileSystemService> ().WriteFile ("common/persistence/persistentValues.xml", stream.ToArray ());
            }
            catch (Exception)
            {
                // Ignore.
            }
        }

        private void LoadPersistentValues ()
        {
            try
            {
                var xml = XDocument.Load(new MemoryStream(this.Emulator.GetService<FileSystemService>().ReadFile("common/persistence/persistentValues.xml")));

                // Read the persistent values.
                foreach (var element in xml.Element("PersistentValues")?.Elements("PersistentValue") ?? new XElement[0])
                {
                    // A missing or unparsable index becomes 0, and an unparsable value becomes 0;
                    // duplicate indexes keep the last one.
                    int.TryParse(element.Attribute("index")?.Value, out int index);
                    // Parsed with the invariant culture so values saved with a '.' decimal
                    // separator read back on any locale.
                    float.TryParse(element.Attribute("value")?.Value, NumberStyles.Float, CultureInfo.InvariantCulture, out float value);

                    this.m_PersistentValues[index] = value;
                }
            }
            catch (Exception)
            {
                // Ignore the save file not found. It is a normal operation
                // if the file still does not exists.
            }
        }
        #endregion

        public void ResetPersistentValues ()
        {
            // Locks are always taken persistent values first, then reset flags, in both reset
            // methods, to keep a single lock order.
            lock (m_PersistentValues)
            {
                lock (m_PersistentValueResetFlags)
                {
                    m_PersistentValueResetFlags.Clear ();

                    foreach (var resetedPair in m_PersistentValues)
                    {
                        // Every index that held a nonzero value is flagged, so the program sees a
                        // reset flag for each one.
                        m_PersistentValueResetFlags.Add (resetedPair.Key);
                    }

                    m_PersistentValues.Clear ();
                    m_NeedToWritePersistentValues = true;
                }
            }
        }
        public void ResetPersistentValue (int index)
        {
            lock (m_PersistentValues)
            {
                lock (m_PersistentValueResetFlags)
                {
                    if (m_PersistentValues.ContainsKey(index))
                    {
                        // Resetting one index drops any flags still pending for other indexes.
                        m_PersistentValueResetFlags.Clear();
                        m_PersistentValueResetFlags.Add(index);

                        m_PersistentValues.Remove(index);
                        m_NeedToWritePersistentValues = true;
                    }
                }
            }
        }

        #region Execution

        /// <summary>
        /// Sets the current instruction to the instruction at the specified address.
        /// </summary>
        /// <param name="address"></param>
        public void GoToInstructionAddress (int address)
        {
            // The address must be the start of an instruction; any other byte offset throws
            // KeyNotFoundException.
            m_InstructionPointer = m_InstructionAddresses[address];
        }

        /// <summary>
        /// Skip the execution to the next instruction.
        /// </summary>
        public void GoToNextInstruction ()
        {
            ++m_InstructionPointer;
        }

        /// <summary>
        /// Runs the program until it is cancelled.
        /// </summary>
        public void Run ()
        {
            this.Run (int.MaxValue);
        }

        /// <summary>
        /// Runs the program only once.
        /// </summary>
        public void RunOnce ()
        {
            this.Run (1);
        }


        /// <summary>
        /// Runs the program.
        /// </summary>
        /// <param name="loopCount"></param>
        public void Run(int loopCount)
        {
            int currentLoop = 0;

            this.m_LastEndOfLoopTime = DateTime.Now;
            LoggingProvider.Engine.Info("Emulator engine starts at " + DateTime.Now.ToString("HH:mm:ss") + ".");

            while (true)
            {
                try
                {
                    // Null when Run is called directly rather than through InternalStart; then
                    // only loopCount ends the loop.
                    if (m_TaskCancellationSource != null)
                    {
                        m_TaskCancellationSource.Token.ThrowIfCancellationRequested ();
                    }

                    // The program must loop back via BranchToStart; running past the last
                    // instruction throws ArgumentOutOfRangeException and stops the engine.
                    Instruction currentInstruction = m_Instructions[this.InstructionPointer];
                    if (currentInstruction is BranchToStart)
                    {
                        // Scan time is the time since the previous end of loop, so it includes the
                        // previous sleep.
                        this.m_CurrentScanTime = (int)DateTime.Now.Subtract(m_LastEndOfLoopTime).TotalMilliseconds;

                        // Write debug information every 250ms.
                        if (DateTime.Now.Subtract(this.m_LastDebugWriteTime).TotalMilliseconds > 250)
                        {
                            this.WriteDebugStream(this.m_DebugValues);
                            this.ResetDebugValues();
                            this.m_LastDebugWriteTime = DateTime.Now;
                        }

                        // Slow down at end-of-loop.
                        Thread.Sleep(Math.Max(1, m_CurrentScanTime));
                        this.m_LastEndOfLoopTime = DateTime.Now;
                    }

                    // With loopCount 1 the loop stops at the first BranchToStart, after its sleep
                    // and before executing it.
                    if (loopCount != int.MaxValue && (currentInstruction is BranchToStart))
                    {
                        ++currentLoop;
                        if (currentLoop >= loopCount)
                        {
                            break;
                        }
                    }

                    // An instruction that jumps to its own address leaves the pointer unchanged,
                    // so it cannot be told apart from a fall-through and advances instead.
                    int savedInstructionPointer = this.InstructionPointer;

                    // Execute the current instruction
                    currentInstruction.Execute ();

                    // Go to next instruction only if the execution process didn't changed the current instruction.
                    if (this.InstructionPointer == savedInstructionPointer)
                    {
                        this.GoToNextInstruction ();
                    }
                }
                catch (OperationCanceledException)
                {
                    LoggingProvider.Engine.Info("Emulator engine stopped because the operation cancelled to stop debug at " + DateTime.Now.ToString() + ".");
                    // Rethrowing ends the task as cancelled, which InternalStop recognises from
                    // the wrapped exception.
                    throw;
                }
                catch (Exception e)
                {
                    LoggingProvider.Engine.Error("Emulator engine stopped because of the error: " + e?.Message, e);
                    throw;
                }
            }
        }

        public virtual float ReadMemoryElementValue (int memoryElementType, int index)
        {
            Type resourceType = this.GetResourceTypeForMemoryElementType (memoryElementType);
            // Element types backed by a resource are read from that resource and never stored in
            // m_DeviceValues.
            if (resourceType != null)
            {
                return this.ReadResourceValue (resourceType, index, memoryElementType);
            }

            lock (m_DeviceValues)
            {
                if (!m_DeviceValues.ContainsKey (memoryElementType))
                {
                    m_DeviceValues[memoryElementType] = new Dictionary<int, IMemoryElementValue> ();
                }

                if (!m_DeviceValues[memoryElementType].ContainsKey (index))
                {
                    m_DeviceValues[memoryElementType][index] = this.CreateMemoryElementValueObject (memoryElementType, index);
                }

                return m_DeviceValues[memoryElementType][index].Value;
            }
        }

        public virtual void WriteMemoryElementValue (int memoryElementType, int index, float value)
        {
            Type resourceType = this.GetResourceTypeForMemoryElementType (memoryElementType);
            if (resourceType != null)
            {
                this.WriteResourceValue (resourceType, index, memoryElementType, value);
                return;
            }

            lock (m_DeviceValues)
            {
                if (!m_DeviceValues.ContainsKey (memoryElementType))
                {
                    m_DeviceValues[memoryElementType] = new Dictionary<int, IMemoryElementValue> ();
                }

                if (!m_DeviceValues[memoryElementType].ContainsKey (index))
                {
                    m_DeviceValues[memoryElementType][index] = this.CreateMemoryElementValueObject (memoryElementType, index);
                }

                // Replace a NaN timer value with zero.
                if (float.IsNaN(value) && memoryElementType == this.InternalTimerMemoryElementType)
                {
                    value = 0f;
                }

                m_DeviceValues[memoryElementType][index].Value = value;
            }
        }

        /// <summary>
        /// Gets a resource type for the specified memory element type if any exists.
        /// </summary>
        /// <param name="memoryElementType"></param>
        /// <returns></returns>
        public Type GetResourceTypeForMemoryElementType (int memoryElementType)
        {
            if (m_MemoryElementResourceTypeMappings.ContainsKey (memoryElementType))
            {
                return m_MemoryElementResourceTypeMappings[memoryElementType];
            }

            return null;
        }

        /// <summary>
        /// Creates a fake memory element value object. 
        /// </summary>
        /// <param name="memoryElementType"></param>
        /// <param name="index"></param>
        /// <returns></returns>
        protected virtual IMemoryElementValue CreateMemoryElementValueObject (int memoryElementType, int index)
        {
            return new SimpleMemoryElementValue (memoryElementType, index);
        }

        protected virtual float ReadResourceValue (Type resourceType, int index, int memoryElement)
        {
            IMemoryElementReadableResource resource = (IMemoryElementReadableResource)this.Emulator.GetService<ResourceManager> ().GetResource (resourceType, index);
            if (resource == null)
            {
                // A resource index that does not exist reads as NaN, which the timer rule above
                // turns into zero when written to a timer.
                return Single.NaN;
            }

            return resource.ReadMemoryElementValue (memoryElement);
        }

        protected virtual void WriteResourceValue (Type resourceType, int index, int memoryElement, float value)
        {
            IMemoryElementWritableResource resource = (IMemoryElementWritableResource)this.Emulator.GetService<ResourceManager> ().GetResource (resourceType, index);
            // Writes to a missing resource are dropped.
            if(resource != null)
            {
                resource.WriteMemoryElementValue (memoryElement, value);
            }
        }

        public void SetDebugValue (int address, float value)
        {
            // Keyed by address in a sorted map, so the debug stream lists values in program order
            // and later writes to the same address overwrite earlier ones.
            m_DebugValues[address] = value;
        }

        public void ResetDebugValues ()
        {
            m_DebugValues.Clear ();
        }

        /// <summary>
        /// Called at most once every 250 ms from the run loop, then the values are cleared.
        /// </summary>
        protected virtual void WriteDebugStream (SortedDictionary<int, float> values)
        {
        }

        #endregion

        #region Member Attributes

        public int InstructionPointer
        {
            get { return m_InstructionPointer; }
        }

        /// <summary>
        /// Exposes the size of the stack pointers in the emulator - will be different depending on the device family.
        /// </summary>
        public virtual int StackPointerSize
        {
            get { return 2; }
        }

        /// <summary>
        /// Exposes the size of the memory type parameters in the emulator - will be different depending on the device family.
        /// </summary>
        public virtual int MemoryDeviceTypeParameterSize
        {
            get { return 2; }
        }

        /// <summary>
        /// Exposes the size of the instruction pointer in the emulator - will be different depending on the device family.
        /// </summary>
        public virtual int InstructionPointerSize
        {
            get { return 4; }
        }

        public Endianness Endianness
        {
            get { return Endianness.LittleEndian; }
        }

        public virtual int InternalTimerMemoryElementType
        {
            get
            {
                // Memory element type 47 is the one DecrementInternalTimers counts down;
                // subclasses may override it.
                return 47;
            }
        }

        public int CurrentScanTime
        {
            get => this.m_CurrentScanTime;
        }

        #endregion
    }
}
