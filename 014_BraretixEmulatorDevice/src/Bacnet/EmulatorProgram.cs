/*
 * BACnet Program object that turns writes of its program-change request into actions on the
 * emulator's control engine services, reached through the BacnetDatabase passed to it. After
 * handling any request, ProgramChange is set back to Ready. Load and Restart go through
 * LoadProgram, which uses the ControlEngine service. Halt, Run, Unload and Restart's stop step use
 * the StackBasedControlEngine service.
 */
using Braretix.Emulator.Device.DeviceEmulators;
using Braretix.Emulator.Device.Configuration.Common;
using Braretix.Network.Data.Bacnet;
using Braretix.Shared.Properties;
using System;
using Braretix.Emulator.Device.ControlEngine;
using Braretix.Network.Data;
using Braretix.Emulator.Device.ControlEngine.StackBased;

namespace Braretix.Emulator.Device.Bacnet
{
    public class EmulatorProgram : Program, IObjectPropertyValueHandler
    {
        private BacnetDatabase m_Database;

        public EmulatorProgram(IDevice owner, ObjectIdentifier identifier, BacnetDatabase database)
            : base(owner, identifier)
        {
            m_Database = database;
        }

        #region IObjectPropertyValueHandler implementation

        public void NotifyValueChanged(ObjectProperty prop, PropertyValueChangedEventArgs changeEvent)
        {
            // Changes to any other property are ignored.
            if (prop == ProgramChangeProperty)
            {
                // A request with no case here, including Ready itself, changes nothing but is
                // still reset to Ready.
                switch (ProgramChange)
                {
                    case ProgramRequest.Halt:
                        m_Database.Emulator.GetService<StackBasedControlEngine>().Stop();
                        ProgramState = ProgramState.Halted;
                        break;

                    case ProgramRequest.Load:
                        LoadProgram();
                        break;

                    case ProgramRequest.Restart:
                        m_Database.Emulator.GetService<StackBasedControlEngine>().Stop();
                        LoadProgram();
                        break;

                    case ProgramRequest.Run:
                        m_Database.Emulator.GetService<StackBasedControlEngine>().Start();
                        ProgramState = ProgramState.Running;
                        break;

                    case ProgramRequest.Unload:
                        // Unload stops the engine like Halt but leaves the program Idle rather
                        // than Halted.
                        m_Database.Emulator.GetService<StackBasedControlEngine>().Stop();
                        ProgramState = ProgramState.Idle;
                        break;
                }

                // Clear command
                ProgramChange = ProgramRequest.Ready;
            }
        }

        public void ReadPropertyValue(ObjectProperty prop)
        {
        }

        public void SaveValue(ObjectProperty prop)
        {
        }

        #endregion

        #region private methods

        private void LoadProgram()
        {
            try
            {
                // The program is loaded before the engine starts; if either call throws, the error
                // is logged, ProgramState keeps its old value and the request is still reset to
                // Ready.
                m_Database.Emulator.GetService<ControlEngine.ControlEngine>().LoadProgram();
                m_Database.Emulator.GetService<ControlEngine.ControlEngine>().Start();

                ProgramState = ProgramState.Running;
            }
            catch (Exception e)
            {
                LoggingProvider.Engine.Error("Could not load program", e);
            }
        }

        #endregion
    }
}
