/*
 * Keeps a shared table of per-port lock timestamps, guarded by a lock on the PortLocks type so
 * threads in one process see each other's locks; Lock records the current time and Unlock resets
 * it to DateTime.MinValue.
 */
using System;
using System.Collections.Generic;

namespace WinIoLibNet
{
    internal class PortLocks
    {
        /// <summary>
        /// Locks older than this many seconds count as expired and can be taken again without an
        /// Unlock.
        /// </summary>
        public static int maxLockSeconds = 60;

        private PortLocks()
        {
            ;
        }

        private static SortedDictionary<string, DateTime> _dPort2Lock = null;

        private static SortedDictionary<string, DateTime> dPort2Lock
        {
            get
            {
                if (PortLocks._dPort2Lock == null)
                {
                    PortLocks._dPort2Lock = new SortedDictionary<string, DateTime>();
                }
                return PortLocks._dPort2Lock;
            }
        }

        public static bool Lock(string port)
        {
            bool blnLocked;
            lock (typeof(PortLocks))
            {
                // A port with no entry reads as DateTime.MinValue, the same as a released lock.
                DateTime dtLocked = dPort2Lock.ContainsKey(port) ? dPort2Lock[port] : DateTime.MinValue;

                if (dtLocked != DateTime.MinValue)//they already have the lock
                {
                    // With maxLockSeconds 60, a lock taken 30 seconds ago refuses; one taken 61
                    // seconds ago is overwritten.
                    if ((DateTime.Now.Subtract(dtLocked).TotalSeconds < maxLockSeconds))//the lock is not expired
                    {
                        return false;//they cannot get another lock
                    }
                }
                dPort2Lock[port] = DateTime.Now;//their lock is set to now
                blnLocked = true;
            }
            return blnLocked;
        }

        public static void Unlock(string port)
        {
            lock (typeof(PortLocks))
            {
                dPort2Lock[port] = DateTime.MinValue;//their lock is released
            }
        }
    }
}
