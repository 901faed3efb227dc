/*
 * Checks the owner's device every second for a binary file of unconfirmed private transfers and
 * raises one event for each record found in it. Start attaches the handler and starts a one-shot
 * timer. Each tick reads the file through IFileService, or through IDatabaseFileService when the
 * first is absent, parses the records, and then restarts the timer. Stop detaches the handler and
 * halts the timer.
 */
using Braretix.Network.Data.Bacnet;
using Braretix.Network.Data.Services;
using Braretix.Shared.Tools;
using System.Collections.Generic;
using System.IO;
using System.Timers;

namespace Braretix.Network.Data.Rest.Services.V1.Bacnet
{
   internal class RestUnconfirmedPrivateTransferManager : IUnconfirmedPrivateTransferManager
   {
      private List<int> m_ServiceNumbersFilter = new List<int>();
      /// <summary>
      /// AutoReset is off, so the next tick starts only after the handler's finally block restarts
      /// the timer; parses therefore never overlap.
      /// </summary>
      private Timer m_Timer = new Timer(1000) { AutoReset = false };
      private INetworkObject m_Owner;
      private bool m_FilterMessages;

      public bool FilterMessages
      {
         get { return m_FilterMessages; }
         set { m_FilterMessages = value; }
      }

      public List<int> ServiceNumbersFilter
      {
         get { return m_ServiceNumbersFilter; }
      }

      public INetworkObject Owner
      {
         get { return m_Owner; }
      }

      public RestUnconfirmedPrivateTransferManager(INetworkObject owner)
      {
         m_Owner = owner;
      }

      public void Start()
      {
         m_Timer.Elapsed += OnTimerElapsed;
         m_Timer.Start();
      }

      private void OnTimerElapsed(object sender, ElapsedEventArgs e)
      {
         try
         {
            IFileService fileService = Owner.GetService<IFileService>();
            IDatabaseFileService databaseFileService = Owner.GetService<IDatabaseFileService>(); 
            // The content stays empty when neither service is present or the file is missing, so
            // the parse loop does not run.
            byte[] fileContent = new byte[0];
            try
            {
               if (fileService != null)
                  fileContent = fileService.ReadFile("bacnet/unconfirmed-private-transfers.bin");
               else if (databaseFileService != null)
                  fileContent = databaseFileService.ReadFile(Owner, "bacnet/unconfirmed-private-transfers.bin");
            }
            catch (FileNotFoundException)
            {
               // File must not exist, then nothing to process : do nothing.
            }
            using (MemoryStream ms = new MemoryStream(fileContent))
            {
               while (ms.Position < ms.Length - 1)
               {
                  byte[] buffer = new byte[2];
                  // Each record reads two bytes and then two more into the same buffer, so the
                  // service number comes from the second pair, little-endian; for example, 0x05
                  // 0x01 gives 5 + (1 << 8) = 261.
                  if (ms.Read(buffer, 0, 2) < 2 || ms.Read(buffer, 0, 2) < 2)
                     break;
                  int serviceNumber = buffer[0] + (buffer[1] << 8);
                  buffer = new byte[4];
                  if (ms.Read(buffer, 0, 4) < 4)
                     break;
                  int packetSize = BinaryConverter.ToInt32(buffer, Endianness.Little);
                  // A negative size, or one larger than the bytes left, stops the parse instead of
                  // reading a short payload.
                  if (packetSize < 0 || packetSize > ms.Length - ms.Position)
                     break;
                  buffer = new byte[packetSize];
                  ms.Read(buffer, 0, packetSize);

                  this.PrivateTransferMessageReceived?.Invoke(this, new PrivateTransferMessageReceivedEventArgs()
                  {
                     ServiceNumber = serviceNumber,
                     PrivateData = buffer
                  });
               }
            }
         }
         finally
         {
            m_Timer.Start();
         }
      }

      public void Stop()
      {
         m_Timer.Elapsed -= this.OnTimerElapsed;
         m_Timer.Stop();
      }

      #region Events
      public event IUnconfirmedPrivateTransferManager.PrivateTransferMessageReceivedEventHandler PrivateTransferMessageReceived;
      #endregion
   }
}
