/*
 * Detects another running instance through one named system mutex: IsRunning waits 10 ms for it,
 * and DeleteStartupMutex releases ownership gained there.
 */
using System.Threading;

namespace SolreTra.BTCVT.WirelessUtility
{
   public class StartupMutex
   {
      // Mutex
      private Mutex m_mutex;


      public StartupMutex()
      { 
         m_mutex = new Mutex(false,"WirelessUtilityStarted");
      }

      public void DeleteStartupMutex()
      {
         m_mutex.ReleaseMutex();
      }

      public bool IsRunning()
      {
         return !m_mutex.WaitOne(10,true);
      }
   }
}
